/*
 * Holds three SimpleName operands, each optional and each parented to this node when assigned.
 * Visitors receive them strictly as first, second, third, followed by the base class's children. A
 * missing operand is skipped without shifting the roles of the others.
 */
using Parser.Base;

internal sealed class RangeExpressionNode : AstNode
{
    private SimpleName firstOperand;
    private SimpleName secondOperand;
    private SimpleName thirdOperand;

    [Child]
    internal SimpleName FirstOperand
    {
        get => firstOperand;
        set
        {
            firstOperand = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal SimpleName SecondOperand
    {
        get => secondOperand;
        set
        {
            secondOperand = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal SimpleName ThirdOperand
    {
        get => thirdOperand;
        set
        {
            thirdOperand = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322558312);

    public RangeExpressionNode(TextRange range) : base(range)
    {
    }

    /// <summary>
    /// With only the first and third operands set, a visitor sees two names, so an operand's
    /// position cannot be recovered from the visit order alone.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (firstOperand != null)
            visitor.Visit(firstOperand);
        if (secondOperand != null)
            visitor.Visit(secondOperand);
        if (thirdOperand != null)
            visitor.Visit(thirdOperand);
        base.AcceptChildren(ref visitor);
    }
}
