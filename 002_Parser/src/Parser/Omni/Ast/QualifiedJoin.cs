/*
 * A qualified join of two table references: the join type, the join condition (Specification) and an optional join hint.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

/// <summary>
/// Represents a join of two table references. The join type and an optional hint are stored as
/// plain values, while Left, Right and Specification are child nodes whose init accessors make this
/// node their parent.
/// </summary>
public sealed class QualifiedJoin(TextRange textRange) : AstNode(textRange)
{
    /// <summary>
    /// JoinType and Hint are enum values rather than nodes, so AcceptChildren never visits them.
    /// </summary>
    public TableJoinType JoinType { get; init; }

    public TableJoinHintType? Hint { get; init; }

    [Child] public TableReference? Left { get; init { field = value; value?.SetParentNode(this); } }

    [Child] public TableReference? Right { get; init { field = value; value?.SetParentNode(this); } }

    [Child] public JoinSpecification? Specification { get; init { field = value; value?.SetParentNode(this); } }

    public override string NodeName => nameof(QualifiedJoin);

    /// <summary>
    /// Visits the children in the order Left, Right, then Specification, skipping any that are
    /// null, and then calls the base AcceptChildren.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Left is not null)
            visitor.Visit(Left);
        if (Right is not null)
            visitor.Visit(Right);
        if (Specification is not null)
            visitor.Visit(Specification);

        base.AcceptChildren(ref visitor);
    }
}
