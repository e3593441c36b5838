/*
 * Represents a CREATE TYPE statement whose Type value says what kind of type is declared, with
 * parts for a base type, enum labels, composite parts, table-style items and a row limit. Name is
 * required at construction and is the declared name reported through ICreateType and
 * GetObjectName. The enum, composite, table-item and row-limit properties use ordinary setters, so
 * they can be filled in after the node is created, and each assignment re-parents the new value to
 * this type.
 */
using Meta;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces.Ast;

namespace Parser.Omni.Ast
{
    public class CreateType : ObjectDeclaration, ICreateType
    {
        public CreateType(TextRange textRange) : base(textRange)
        {
        }

        // Kind
        private readonly TypeType type;
        public TypeType Type { get => type; init => type = value; }

        // Name
        private FullName name;
        [Child]
        public required FullName Name { get => name; init { name = value; value?.SetParentNode(this); } }

        /// <summary>
        /// NotNull has three values: null is kept apart from false.
        /// </summary>
        private readonly bool? notNull;
        public bool? NotNull { get => notNull; init => notNull = value; }

        private DataTypeDefinition baseType;
        [Child]
        public DataTypeDefinition BaseType { get => baseType; init { baseType = value; value?.SetParentNode(this); } }

        private StringLiteral[] enumItems;
        [Child]
        public StringLiteral[] EnumItems
        {
            get => enumItems;
            set
            {
                enumItems = value;
                if (value != null)
                    foreach (var item in value)
                        item?.SetParentNode(this);

            }
        }

        private CompositeItemPart[] compositeItemParts;
        [Child]
        public CompositeItemPart[] CompositeItemParts
        {
            get => compositeItemParts;
            set
            {
                compositeItemParts = value;
                if (value != null)
                    foreach (var item in value)
                        item?.SetParentNode(this);
            }
        }

        /// <summary>
        /// Reuses the table item node from CREATE TABLE, so table-typed definitions share its
        /// column, constraint and index shapes.
        /// </summary>
        private CreateTableItem[] tableItems;
        [Child]
        public CreateTableItem[] TableItems
        {
            get => tableItems;
            set
            {
                tableItems = value;
                if (value != null)
                    foreach (var item in value)
                        item?.SetParentNode(this);
            }
        }

        private Expression tableRowLimit;
        [Child]
        public Expression TableRowLimit
        {
            get => tableRowLimit;
            set
            {
                tableRowLimit = value;
                value?.SetParentNode(this);
            }
        }


        public override FullyQualifiedName GetObjectName() => this.Name.FullName2;

        /// <summary>
        /// Reads come from the base class's Scope; writes go through AttachScope.
        /// </summary>
        public Scope Scope
        {
            get => base.Scope;
            set => AttachScope(value);
        }
        public IFullName DeclaredName => Name;

        public MetadataObjectType ObjectType => MetadataObjectType.Type;

        public override string NodeName => "CREATE TYPE";

        /// <summary>
        /// Visits the single children first (Name, BaseType, TableRowLimit), then the enum items,
        /// composite parts and table items in stored order, skipping nulls.
        /// </summary>
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Name != null) visitor.Visit(Name);
            if (BaseType != null) visitor.Visit(BaseType);
            if (TableRowLimit != null) visitor.Visit(TableRowLimit);
            if (EnumItems != null) foreach (var item in EnumItems) if (item != null) visitor.Visit(item);
            if (CompositeItemParts != null) foreach (var item in CompositeItemParts) if (item != null) visitor.Visit(item);
            if (TableItems != null) foreach (var item in TableItems) if (item != null) visitor.Visit(item);
            base.AcceptChildren(ref visitor);
        }
    }
}
