/*
 * A range of partition numbers in a TRUNCATE item: its left and right bound expressions.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

/// <summary>
/// Represents a range of partition numbers with two optional bound expressions. Each init accessor
/// makes this node the parent of its bound, and AcceptChildren visits the left bound before the
/// right bound.
/// </summary>
public sealed class Range(TextRange textRange) : AstNode(textRange)
{
    [Child] public Expression? LeftPartitionNumberExpression { get; init { field = value; value?.SetParentNode(this); } }

    [Child] public Expression? RightPartitionNumberExpression { get; init { field = value; value?.SetParentNode(this); } }

    public override string NodeName => nameof(Range);

    /// <summary>
    /// Either bound may be null and is then skipped, so a range with only one bound visits just
    /// that one before the base AcceptChildren.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (LeftPartitionNumberExpression is not null)
            visitor.Visit(LeftPartitionNumberExpression);
        if (RightPartitionNumberExpression is not null)
            visitor.Visit(RightPartitionNumberExpression);

        base.AcceptChildren(ref visitor);
    }
}
