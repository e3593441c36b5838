/*
 * A general node holding up to three SqlExpression children in fixed slots, with no lists.
 * Assigning a non-null expression makes this node its parent. AcceptChildren visits FirstChild,
 * SecondChild and ThirdChild in that order, skipping any empty slot, before calling the base
 * AstNode. Because empty slots are skipped, a visitor counting positions sees only two visits when
 * SecondChild is null, for example.
 */
using Parser.Base;

internal sealed class ThreeChildNode : AstNode
{
    private SqlExpression _firstChild;
    private SqlExpression _secondChild;
    private SqlExpression _thirdChild;

    public ThreeChildNode(TextRange range) : base(range)
    {
    }

    [Child()]
    internal SqlExpression FirstChild
    {
        get => _firstChild;
        set
        {
            _firstChild = value;
            if (value != null) value.SetParentNode(this);
        }
    }

    [Child()]
    internal SqlExpression SecondChild
    {
        get => _secondChild;
        set
        {
            _secondChild = value;
            if (value != null) value.SetParentNode(this);
        }
    }

    [Child()]
    internal SqlExpression ThirdChild
    {
        get => _thirdChild;
        set
        {
            _thirdChild = value;
            if (value != null) value.SetParentNode(this);
        }
    }

    public override string NodeName
        => StringResolver.GetString(-322557919);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (FirstChild != null)
        {
            visitor.Visit(FirstChild);
        }

        if (SecondChild != null)
        {
            visitor.Visit(SecondChild);
        }

        if (ThirdChild != null)
        {
            visitor.Visit(ThirdChild);
        }

        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
