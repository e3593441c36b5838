/*
 * Represents a CREATE TABLE statement as a syntax node whose init-only properties hold each
 * optional clause, and each one sets this table as the parent of every non-null child it receives.
 * Column, index and table-constraint entries all live in the single Items array. The Columns,
 * TableIndexes and TableConstraints views and FindColumn filter that array by each item's Type on
 * every call, so they always reflect the current Items. AddItem rebuilds Items to append one
 * entry, and AcceptChildren hands the children to a visitor in a fixed order before deferring to
 * the base class.
 */
using Meta;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces.Ast;
using System.Linq;

namespace Parser.Omni.Ast
{
    /// <summary>
    /// Implements ICreateTable, and through the Scope, DeclaredName and ObjectType members it
    /// exposes the table as a declared metadata object of kind Table.
    /// </summary>
    public class CreateTable : ObjectDeclaration, ICreateTable
    {
        public CreateTable(TextRange textRange) : base(textRange)
        {
        }

        // Flags
        private TableCreationFlags tableCreationFlags;
        public TableCreationFlags TableCreationFlags { get => tableCreationFlags; set => tableCreationFlags = value; }

        // LIKE
        private FullName likeTable;
        /// <summary>
        /// Like every child property here, the init stores the value and, only when it is not null,
        /// makes this table its parent, so an absent clause leaves nothing to link.
        /// </summary>
        [Child]
        public FullName LikeTable { get => likeTable; init { likeTable = value; value?.SetParentNode(this); } }

        // Type
        private CreateTableType type;
        public CreateTableType Type { get => type; set => type = value; }
        
        // Select
        private Select select;
        [Child]
        public Select Select { get => select; init { select = value; value?.SetParentNode(this); } }

        // Table name
        private FullName name;
        [Child]
        public FullName Name { get => name; set { name = value; value?.SetParentNode(this); } }

        // Partitions
        private Identifier partitionScheme;
        [Child]
        public Identifier PartitionScheme { get => partitionScheme; init { partitionScheme = value; value?.SetParentNode(this); } }

        private Identifier partitionColumn;
        [Child]
        public Identifier PartitionColumn { get => partitionColumn; init { partitionColumn = value; value?.SetParentNode(this); } }

        // Hash distribution
        private Identifier[] hashDistributionColumns;
        /// <summary>
        /// A null array is stored as given and null entries are skipped, so only identifiers that
        /// are present get this table as their parent.
        /// </summary>
        [Child]
        public Identifier[] HashDistributionColumns
        {
            get => hashDistributionColumns;
            init
            {
                hashDistributionColumns = value;
                if (value != null)
                    foreach (var item in value)
                        item?.SetParentNode(this);
            }
        }

        /// <summary>
        /// Distribution is a plain enum value, not a node, so it is neither parented nor visited.
        /// </summary>
        private readonly DistributionType distribution;
        public DistributionType Distribution { get => distribution; init => distribution = value; }

        // Filegroup
        private Identifier fileGroup;
        [Child]
        public Identifier FileGroup { get => fileGroup; init { fileGroup = value; value?.SetParentNode(this); } }

        // Text image filegroup
        private Identifier textImageFileGroup;
        [Child]
        public Identifier TextImageFileGroup { get => textImageFileGroup; init { textImageFileGroup = value; value?.SetParentNode(this); } }

        // Columns
        public ColumnDefinition[] Columns => this.Items.Where(a => a.Type == CreateTableItemType.Column).Select(a => a.Column).ToArray();

        // Indexes
        public TableIndex[] TableIndexes => this.Items.Where(a => a.Type == CreateTableItemType.Index).Select(a => a.TableIndex).ToArray();

        // Constraints
        public TableConstraint[] TableConstraints => this.Items.Where(a => a.Type == CreateTableItemType.TableConstraint).Select(a => a.TableConstraint).ToArray();

        // Partition options
        private PartitionOptions partitionOptions;
        [Child]
        public PartitionOptions PartitionOptions { get => partitionOptions; init { partitionOptions = value; value?.SetParentNode(this); } }

        // Type name
        private FullName typeName;
        [Child]
        public FullName TypeName { get => typeName; init { typeName = value; value?.SetParentNode(this); } }

        // Partition bound spec
        private PartitionBoundSpec partitionBoundSpec;
        [Child]
        public PartitionBoundSpec PartitionBoundSpec { get => partitionBoundSpec; init { partitionBoundSpec = value; value?.SetParentNode(this); } }

        // Partition of table parent
        private FullName partitionOfParentTableName;
        [Child]
        public FullName PartitionOfParentTableName { get => partitionOfParentTableName; init { partitionOfParentTableName = value; value?.SetParentNode(this); } }

        // Partition by
        private PartitionByItem partitionItem;
        [Child]
        public PartitionByItem PartitionItem { get => partitionItem; init { partitionItem = value; value?.SetParentNode(this); } }

        // Parameters
        private CreateTableParameter[] createTableParameters;
        [Child]
        public CreateTableParameter[] CreateTableParameters
        {
            get => createTableParameters;
            init
            {
                createTableParameters = value;
                if (value != null)
                    foreach (var item in value)
                        item?.SetParentNode(this);
            }
        }

        private CreateTableWithOptionItem[] createTableWithOptionItems;
        [Child]
        public CreateTableWithOptionItem[] CreateTableWithOptionItems
        {
            get => createTableWithOptionItems;
            init
            {
                createTableWithOptionItems = value;
                if (value != null)
                    foreach (var item in value)
                        item?.SetParentNode(this);
            }
        }

        // Items
        private CreateTableItem[] items;

        /// <summary>
        /// This is the one array here with a public set accessor rather than init, and AddItem
        /// needs it to swap in the grown array; each assignment re-parents every non-null item to
        /// this table.
        /// </summary>
        [Child]
        public CreateTableItem[] Items
        {
            get => items;
            set
            {
                items = value;
                if (value != null)
                    foreach (var item in value)
                        item?.SetParentNode(this);
            }
        }

        private PhysicalProperties physicalProperties;
        [Child]
        public PhysicalProperties PhysicalProperties { get => physicalProperties; init { physicalProperties = value; value?.SetParentNode(this); } }

        private TablePartitioningClauses tablePartitioning;
        [Child]
        public TablePartitioningClauses TablePartitioning { get => tablePartitioning; init { tablePartitioning = value; value?.SetParentNode(this); } }

        /// <summary>
        /// Reads Name without a null check, so a table name must have been set; the object name is
        /// taken from its FullName2.
        /// </summary>
        public override FullyQualifiedName GetObjectName() => this.Name.FullName2;

        /// <summary>
        /// Copies Items into a list, appends the item and assigns a new array through the Items
        /// setter, which also makes the new item a child of this table. Items must already hold an
        /// array, possibly empty, because ToList throws on null. Example: three items become a
        /// fresh four-element array, while anyone still holding the old array keeps the three.
        /// </summary>
        public void AddItem(CreateTableItem item)
        {
            var itemsList = this.Items.ToList();
            itemsList.Add(item);
            this.Items = itemsList.ToArray();
        }

        /// <summary>
        /// Reads come from the base class's Scope; writes go through AttachScope.
        /// </summary>
        public Scope Scope
        {
            get => base.Scope;
            set => AttachScope(value);
        }

        /// <summary>
        /// Returns the node itself, typed as Statement.
        /// </summary>
        public Statement AsOmniStatement() => this;

        public IFullName DeclaredName => Name;

        public MetadataObjectType ObjectType => MetadataObjectType.Table;

        /// <summary>
        /// Scans Items in stored order and keeps only entries whose Type is Column. It returns the
        /// first column whose Name.Name equals columnName under ordinal, case-sensitive string
        /// comparison, or null when none matches. Example: with columns Id and id, looking up "id"
        /// returns the second.
        /// </summary>
        public ColumnDefinition FindColumn(string columnName)
            => this
               .Items
               .Where(a => a.Type == CreateTableItemType.Column)
               .Select(a => a.Column)
               .FirstOrDefault(a => a.Name.Name == columnName);

        public override string NodeName => "CREATE TABLE";

        /// <summary>
        /// Visits the single-node clauses first in this fixed order. Then it visits the arrays:
        /// hash distribution columns, the Columns, TableIndexes and TableConstraints views, the
        /// parameters, the WITH option items and finally Items itself, and only then the base
        /// class's children. Each array is walked in stored order with null entries skipped.
        /// </summary>
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (LikeTable != null) visitor.Visit(LikeTable);
            if (Select != null) visitor.Visit(Select);
            if (Name != null) visitor.Visit(Name);
            if (PartitionScheme != null) visitor.Visit(PartitionScheme);
            if (PartitionColumn != null) visitor.Visit(PartitionColumn);
            if (FileGroup != null) visitor.Visit(FileGroup);
            if (TextImageFileGroup != null) visitor.Visit(TextImageFileGroup);
            if (PartitionOptions != null) visitor.Visit(PartitionOptions);
            if (TypeName != null) visitor.Visit(TypeName);
            if (PartitionBoundSpec != null) visitor.Visit(PartitionBoundSpec);
            if (PartitionOfParentTableName != null) visitor.Visit(PartitionOfParentTableName);
            if (PartitionItem != null) visitor.Visit(PartitionItem);
            if (PhysicalProperties != null) visitor.Visit(PhysicalProperties);
            if (TablePartitioning != null) visitor.Visit(TablePartitioning);
            if (HashDistributionColumns != null) foreach (var item in HashDistributionColumns) if (item != null) visitor.Visit(item);
            // Columns, TableIndexes and TableConstraints are rebuilt from Items at this point, so
            // each follows the order of Items.
            if (Items != null && Columns != null) foreach (var item in Columns) if (item != null) visitor.Visit(item);
            if (Items != null && TableIndexes != null) foreach (var item in TableIndexes) if (item != null) visitor.Visit(item);
            if (Items != null && TableConstraints != null) foreach (var item in TableConstraints) if (item != null) visitor.Visit(item);
            if (CreateTableParameters != null) foreach (var item in CreateTableParameters) if (item != null) visitor.Visit(item);
            if (CreateTableWithOptionItems != null) foreach (var item in CreateTableWithOptionItems) if (item != null) visitor.Visit(item);
            if (Items != null) foreach (var item in Items) if (item != null) visitor.Visit(item);
            base.AcceptChildren(ref visitor);
        }
    }
}
