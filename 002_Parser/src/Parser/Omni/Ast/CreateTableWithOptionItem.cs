/*
 * Represents one option item of a table: a column name with its column constraints, or a table
 * constraint, together with a WithOptions flag and an item Type. The node-valued properties parent
 * what they receive. They are visited column name first, then the table constraint, then each
 * constraint in the array.
 */
using Parser.Base;

namespace Parser.Omni.Ast
{
    public sealed class CreateTableWithOptionItem : AstNode
    {
        public CreateTableWithOptionItem(TextRange textRange) : base(textRange)
        {
        }

        private readonly bool withOptions;

        [Child]
        public Identifier ColumnName
        {
            get => columnName;
            init
            {
                columnName = value;
                value?.SetParentNode(this);
            }
        }
        private Identifier columnName;

        [Child]
        public TableConstraint TableConstraint
        {
            get => tableConstraint;
            init
            {
                tableConstraint = value;
                value?.SetParentNode(this);
            }
        }
        private TableConstraint tableConstraint;

        /// <summary>
        /// WithOptions and Type are plain values, so they are neither parented nor passed to
        /// visitors.
        /// </summary>
        public bool WithOptions { get => withOptions; init => withOptions = value; }

        private readonly CreateTableItemType type;
        public CreateTableItemType Type { get => type; init => type = value; }

        /// <summary>
        /// A null array is kept as null, and null entries inside it are neither parented nor
        /// visited.
        /// </summary>
        [Child]
        public ColumnConstraint[] ColumnConstraints { get => columnConstraints; init {
                columnConstraints = value;
                if (value != null)
                    foreach (var item in value)
                        item?.SetParentNode(this);
            } }
        private ColumnConstraint[] columnConstraints;

        public override string NodeName => "Table option";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (ColumnName != null) visitor.Visit(ColumnName);
            if (this.TableConstraint != null) visitor.Visit(this.TableConstraint);
            if (ColumnConstraints != null) foreach (var item in ColumnConstraints) if (item != null) visitor.Visit(item);
            base.AcceptChildren(ref visitor);
        }
    }
}
