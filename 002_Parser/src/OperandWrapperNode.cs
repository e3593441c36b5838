/*
 * Wraps a single SimpleName operand as its own node. The operand takes this node as its parent on
 * assignment, and it is the only thing handed to visitors before the base class's children.
 */
using Parser.Base;

internal sealed class OperandWrapperNode : AstNode
{
    private SimpleName operand;

    [Child]
    internal SimpleName Operand
    {
        get => operand;
        set
        {
            operand = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322559079);

    public OperandWrapperNode(TextRange range) : base(range)
    {
    }

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (operand != null)
            visitor.Visit(operand);
        base.AcceptChildren(ref visitor);
    }
}
