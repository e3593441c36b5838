/*
 * A number range: Left, and Right when the range is written as n TO m (a partition number
 * range); a single number leaves Right unset.
 */
using Parser.Base;

internal sealed class PairNode5 : AstNode
{
    public PairNode5(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal NumericLiteral Left
    {
        get;
        set { field = value; value?.SetParentNode(this); }
    }

    [Child]
    internal NumericLiteral Right
    {
        get;
        set { field = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(PairNode5);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Left != null) visitor.Visit(Left);
        if (Right != null) visitor.Visit(Right);
        base.AcceptChildren(ref visitor);
    }
}
