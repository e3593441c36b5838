/*
 * Represents a foreign key definition: the local column identifiers and the ReferencesClause are
 * children parented to this node, and NotForReplication is fixed after initialization.
 */
using Parser.Base;

namespace Parser.Omni.Ast
{
    public sealed class ForeignKey : AstNode
    {
        private readonly bool notForReplication;

        private Identifier[] columns;
        private ReferencesClause references;

        public ForeignKey(TextRange textRange) : base(textRange)
        {

        }

        public bool NotForReplication
        {
            get => notForReplication;
            init => notForReplication = value;
        }

        [Child]
        public Identifier[] Columns
        {
            get => columns;
            init
            {
                columns = value;
                // A null array is allowed and leaves Columns null; null identifiers inside it are
                // not parented.
                if (value != null)
                    foreach (Identifier item in value)
                        item?.SetParentNode(this);
            }
        }

        [Child]
        public ReferencesClause References
        {
            get => references;
            set
            {
                references = value;
                value?.SetParentNode(this);
            }
        }

        public override string NodeName => "ForeignKey";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            // References is visited before Columns, the reverse of their declaration order, so a
            // visitor sees the referenced side first and the local columns afterward.
            if (References != null)
                visitor.Visit(References);

            if (Columns != null)
                foreach (var item in Columns)
                    if (item != null)
                        visitor.Visit(item);

            base.AcceptChildren(ref visitor);
        }
    }
}
