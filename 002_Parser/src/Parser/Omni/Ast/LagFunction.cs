/*
 * Partitioning-function node holding a value expression, an optional offset and an optional
 * default, each as an Expression child. AcceptChildren visits them in that order, skipping any
 * that are null, and then lets PartitioningFunction walk its own children.
 */
using Parser.Base;

namespace Parser.Omni.Ast
{
    public sealed class LagFunction(Parser.Base.TextRange textRange) : PartitioningFunction(textRange)
    {
        [Child]
        public Expression? Expression { get; init => SetNode(ref field, value); }
        [Child]
        public Expression? Offset { get; init => SetNode(ref field, value); }
        [Child]
        public Expression? Default { get; init => SetNode(ref field, value); }

        public override string NodeName => nameof(LagFunction);

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Expression is not null)
                visitor.Visit(Expression);

            if (Offset is not null)
                visitor.Visit(Offset);

            if (Default is not null)
                visitor.Visit(Default);

            base.AcceptChildren(ref visitor);
        }
    }
}
