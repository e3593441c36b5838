/*
 * Holds up to four numeric literal children, each optional and set independently of the others.
 */
using Parser.Base;

#nullable disable

namespace Parser.Db2.Ast;

internal sealed class FourChildNode : AstNode
{
    public FourChildNode(TextRange TextRange) : base(TextRange)
    {
    }

    /// <summary>
    /// Each setter makes this node the literal's parent; a null operand is stored and later
    /// skipped.
    /// </summary>
    private NumericLiteral firstOperand;

    [Child]
    internal NumericLiteral FirstOperand { get => firstOperand; set { firstOperand = value; value?.SetParentNode(this); } }

    private NumericLiteral secondOperand;

    [Child]
    internal NumericLiteral SecondOperand { get => secondOperand; set { secondOperand = value; value?.SetParentNode(this); } }

    private NumericLiteral thirdOperand;

    [Child]
    internal NumericLiteral ThirdOperand { get => thirdOperand; set { thirdOperand = value; value?.SetParentNode(this); } }

    private NumericLiteral fourthOperand;

    [Child]
    internal NumericLiteral FourthOperand { get => fourthOperand; set { fourthOperand = value; value?.SetParentNode(this); } }

    public override string NodeName => StringResolver.GetString(-322563358);

    /// <summary>
    /// Visits the operands first to fourth, skipping any that are null, then the base class's
    /// children. With only the first and third set, a visitor sees those two in that order.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.FirstOperand is not null) visitor.Visit(FirstOperand);
        if (this.SecondOperand is not null) visitor.Visit(SecondOperand);
        if (this.ThirdOperand is not null) visitor.Visit(ThirdOperand);
        if (this.FourthOperand is not null) visitor.Visit(FourthOperand);
        base.AcceptChildren(ref visitor);
    }
}
