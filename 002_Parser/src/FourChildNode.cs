/*
 * The thresholds of a query-store statistics filter: four numbers, in written order.
 */
using Parser.Base;

/// <summary>
/// Holds four numeric literals in four separate child slots rather than a list. Each setter links a
/// non-null literal to this node as parent. AcceptChildren visits the set slots from first to
/// fourth, so a missing value is skipped without shifting the positions of the others.
/// </summary>
internal sealed class FourChildNode : AstNode
{
    /// <summary>
    /// Each slot stays null until the parser assigns it; a null slot does not move the remaining
    /// values to other slots.
    /// </summary>
    private NumericLiteral _firstOperand;
    private NumericLiteral _secondOperand;
    private NumericLiteral _thirdOperand;
    private NumericLiteral _fourthOperand;

    public FourChildNode(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal NumericLiteral FirstOperand
    {
        get => _firstOperand;
        set { _firstOperand = value; value?.SetParentNode(this); }
    }

    [Child]
    internal NumericLiteral SecondOperand
    {
        get => _secondOperand;
        set { _secondOperand = value; value?.SetParentNode(this); }
    }

    [Child]
    internal NumericLiteral ThirdOperand
    {
        get => _thirdOperand;
        set { _thirdOperand = value; value?.SetParentNode(this); }
    }

    [Child]
    internal NumericLiteral FourthOperand
    {
        get => _fourthOperand;
        set { _fourthOperand = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(FourChildNode);

    /// <summary>
    /// The fixed order here, first through fourth and then the base children, is the order in which
    /// visitors meet the thresholds.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (FirstOperand != null) visitor.Visit(FirstOperand);
        if (SecondOperand != null) visitor.Visit(SecondOperand);
        if (ThirdOperand != null) visitor.Visit(ThirdOperand);
        if (FourthOperand != null) visitor.Visit(FourthOperand);
        base.AcceptChildren(ref visitor);
    }
}
