/*
 * Partitioning-function node with the same shape and walk as LagFunction: Expression, then Offset,
 * then Default, each skipped when null, followed by the PartitioningFunction children. Only the
 * class and its node name tell the two apart.
 */
using Parser.Base;

namespace Parser.Omni.Ast
{
    public sealed class LeadFunction(Parser.Base.TextRange textRange) : PartitioningFunction(textRange)
    {
        [Child]
        public Expression? Expression { get; init => SetNode(ref field, value); }
        [Child]
        public Expression? Offset { get; init => SetNode(ref field, value); }
        [Child]
        public Expression? Default { get; init => SetNode(ref field, value); }

        public override string NodeName => nameof(LeadFunction);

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
