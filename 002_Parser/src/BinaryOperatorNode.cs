/*
 * A two-argument predicate written as keyword (left, right): its operands.
 */
using Parser.Base;

/// <summary>
/// Derives from TypedNodeBase rather than AstNode, and any children the base adds are visited after
/// the two operands.
/// </summary>
internal sealed class BinaryOperatorNode : TypedNodeBase
{
    private SqlExpression _leftOperand;
    private SqlExpression _rightOperand;

    public BinaryOperatorNode(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SqlExpression LeftOperand
    {
        get => _leftOperand;
        // Storing a non-null operand makes this node its parent, and null clears the slot without
        // error.
        set { _leftOperand = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SqlExpression RightOperand
    {
        get => _rightOperand;
        set { _rightOperand = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(BinaryOperatorNode);

    /// <summary>
    /// Left is always visited before right, and missing operands are skipped.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (LeftOperand != null) visitor.Visit(LeftOperand);
        if (RightOperand != null) visitor.Visit(RightOperand);
        base.AcceptChildren(ref visitor);
    }
}
