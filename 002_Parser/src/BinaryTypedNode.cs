/*
 * A scalar function call with two expression arguments, LeftTyped and RightTyped.
 */
using Parser.Base;

/// <summary>
/// Both arguments are optional slots, so either may be null and the node is still walkable.
/// </summary>
internal sealed class BinaryTypedNode : TypedNodeBase
{
    private SqlExpression _leftTyped;
    private SqlExpression _rightTyped;

    public BinaryTypedNode(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SqlExpression LeftTyped
    {
        get => _leftTyped;
        // Setting a non-null argument makes this node its parent.
        set { _leftTyped = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SqlExpression RightTyped
    {
        get => _rightTyped;
        set { _rightTyped = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(BinaryTypedNode);

    /// <summary>
    /// Visits LeftTyped, then RightTyped, skipping empty ones, before the base class's children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (LeftTyped != null) visitor.Visit(LeftTyped);
        if (RightTyped != null) visitor.Visit(RightTyped);
        base.AcceptChildren(ref visitor);
    }
}
