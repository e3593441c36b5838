/*
 * Represents one filter clause holding a predicate expression and a HierIds child; each is
 * parented to this node when assigned and visited, predicate first, when present.
 */
using Parser.Base;

namespace Parser.Omni.Ast
{
    public sealed class FilterClause : AstNode
    {
        private Expression predicate;
        private HierIds hierIds;

        public FilterClause(TextRange textRange) : base(textRange)
        {

        }

        [Child]
        public Expression Predicate
        {
            get => predicate;
            init
            {
                predicate = value;
                value?.SetParentNode(this);
            }
        }

        [Child]
        public HierIds HierIds
        {
            get => hierIds;
            init
            {
                hierIds = value;
                value?.SetParentNode(this);
            }
        }

        public override string NodeName => "FilterClause";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Predicate != null)
                visitor.Visit(Predicate);

            // HierIds is visited after the predicate; either one may be null and is then skipped
            // before the base class handles its own part.
            if (HierIds != null)
                visitor.Visit(HierIds);

            base.AcceptChildren(ref visitor);
        }
    }
}
