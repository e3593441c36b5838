/*
 * Groups several FilterClause nodes into one list node: assigning the array parents every non-null
 * clause to this node, and AcceptChildren visits them in array order.
 */
using Parser.Base;

namespace Parser.Omni.Ast
{
    public sealed class FilterClauses : AstNode
    {
        private FilterClause[] clauses;

        public FilterClauses(TextRange textRange) : base(textRange)
        {

        }

        [Child]
        public FilterClause[] Clauses
        {
            get => clauses;
            init
            {
                clauses = value;
                // A null array leaves Clauses null rather than empty, so readers outside
                // AcceptChildren need their own null check.
                if (value != null)
                    foreach (FilterClause item in value)
                        item?.SetParentNode(this);
            }
        }

        public override string NodeName => "FilterClauses";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Clauses != null)
                foreach (var item in Clauses)
                    if (item != null)
                        visitor.Visit(item);

            base.AcceptChildren(ref visitor);
        }
    }
}
