/*
 * Wraps one optional SimpleName operand; assigning it makes this node its parent, and
 * AcceptChildren visits it only when set, then runs the base walk.
 */
using Parser.Base;

internal sealed class UnaryWrapperNode : AstNode
{
    private SimpleName? _operand;

    public UnaryWrapperNode(TextRange range) : base(range)
    {
    }

    [Child]
    internal SimpleName? Operand
    {
        get => _operand;
        set { _operand = value; value?.SetParentNode(this); }
    }


    public override string NodeName => "Semantic Object Node Normalizedx Node";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Operand != null)
        {
            visitor.Visit(Operand);
        }

        base.AcceptChildren(ref visitor);
    }
}
