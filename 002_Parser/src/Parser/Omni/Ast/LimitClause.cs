/*
 * Clause node holding a single limit Expression child. AcceptChildren visits it only when it is
 * set and then runs the base walk.
 */
using Parser.Base;

namespace Parser.Omni.Ast
{
    public sealed class LimitClause(Parser.Base.TextRange textRange) : AstNode(textRange)
    {
        [Child]
        public Expression? Expression { get; init => SetNode(ref field, value); }

        public override string NodeName => nameof(LimitClause);

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Expression is not null)
                visitor.Visit(Expression);

            base.AcceptChildren(ref visitor);
        }
    }
}
