/*
 * A parenthesized name after a keyword, such as KEY (name): the name is Operand. The setter
 * parents it to this node, and traversal visits it before the base children.
 */
using Parser.Base;

internal sealed class SingleChildNode3 : AstNode
{
    private SimpleName _operand;

    public SingleChildNode3(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SimpleName Operand
    {
        get => _operand;
        set { _operand = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(SingleChildNode3);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Operand != null) visitor.Visit(Operand);
        base.AcceptChildren(ref visitor);
    }
}
