/*
 * Partitioning-function node with a single Expression child. The visitor gets that expression when
 * it is set, and PartitioningFunction's children are walked after it.
 */
using Parser.Base;

namespace Parser.Omni.Ast
{
    public sealed class LastValueFunction(Parser.Base.TextRange textRange) : PartitioningFunction(textRange)
    {
        [Child]
        public Expression? Expression { get; init => SetNode(ref field, value); }

        public override string NodeName => nameof(LastValueFunction);

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Expression is not null)
                visitor.Visit(Expression);

            base.AcceptChildren(ref visitor);
        }
    }
}
