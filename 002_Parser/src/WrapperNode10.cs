/*
 * Syntax node with one SQL expression as its only child, parented to the node by the Inner5 setter
 * and visited before the base children. Wrap builds one with an empty text range around an
 * expression first passed through DelegatingExpression.Wrap.
 */
using Parser.Base;

#pragma warning disable CS1591

internal sealed class WrapperNode10 : SqlExpression
{
    private SqlExpression _inner;

    internal WrapperNode10(TextRange range)
        : base(range)
    {
    }

    [Child]
    internal SqlExpression Inner5
    {
        get => this._inner;
        set
        {
            this._inner = value;
            value?.SetParentNode(this);
        }
    }

    internal static WrapperNode10 Wrap(SqlExpression expression)
    {
        return new WrapperNode10(TextRange.Empty) { Inner5 = DelegatingExpression.Wrap(expression) };
    }

    public override string NodeName => StringResolver.GetString(-322516906);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Inner5 != null)
        {
            visitor.Visit(Inner5);
        }
        base.AcceptChildren(ref visitor);
    }
}
#pragma warning restore CS1591
