/*
 * Represents one parameter of a table definition, such as a tablespace, a method name,
 * partition-by items, storage parameters or parent tables, and Parameter records which kind it is.
 * Each child property stores its value and makes this node its parent; arrays are handled entry by
 * entry with nulls skipped. AcceptChildren visits the single identifiers before the arrays.
 */
using Parser.Base;

namespace Parser.Omni.Ast
{
    public sealed class CreateTableParameter : AstNode
    {
        public CreateTableParameter(TextRange textRange) : base(textRange)
        {
        }
        private readonly CreateTableSpecParameter parameter;

        [Child]
        public Identifier TableSpace
        {
            get => tableSpace;
            init
            {
                tableSpace = value;
                value?.SetParentNode(this);
            }
        }

        private Identifier tableSpace;

        [Child]
        public Identifier MethodName
        {
            get => methodName;
            init
            {
                methodName = value;
                value?.SetParentNode(this);
            }
        }

        private Identifier methodName;

        /// <summary>
        /// Parameter is a plain value, not a node, so it is neither parented nor visited.
        /// </summary>
        public CreateTableSpecParameter Parameter { get => parameter; init => parameter = value; }

        [Child]
        public PartitionByItem[] PartitionByItems { get => partitionByItems; init { partitionByItems = value;
                if (value != null)
                    foreach (var item in value)
                        item?.SetParentNode(this);
            } }
        private PartitionByItem[] partitionByItems;

        [Child]
        public TableStorageParameter[] StorageParameters { get => storageParameters; init {
                storageParameters = value;
                if (value != null)
                    foreach (var item in value)
                        item?.SetParentNode(this);
            } }
        private TableStorageParameter[] storageParameters;

        /// <summary>
        /// An array of table names; every non-null entry is parented here and is visited last among
        /// the arrays.
        /// </summary>
        [Child]
        public FullName[] ParentTable { get => parentTable; init { parentTable = value;
                if (value != null)
                    foreach (var item in value)
                        item?.SetParentNode(this);
            } }
        private FullName[] parentTable;

        public override string NodeName => "Table parameter";

        /// <summary>
        /// The order is TableSpace, MethodName, then PartitionByItems, StorageParameters and
        /// ParentTable, each array in stored order, and then the base children.
        /// </summary>
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (TableSpace != null) visitor.Visit(TableSpace);
            if (MethodName != null) visitor.Visit(MethodName);
            if (PartitionByItems != null) foreach (var item in PartitionByItems) if (item != null) visitor.Visit(item);
            if (StorageParameters != null) foreach (var item in StorageParameters) if (item != null) visitor.Visit(item);
            if (ParentTable != null) foreach (var item in ParentTable) if (item != null) visitor.Visit(item);
            base.AcceptChildren(ref visitor);
        }
    }
}
