/*
 * A typed node holding an expression, a data type reference and a quoted string in three fixed
 * slots. Each non-null value assigned becomes a child of this node. AcceptChildren visits Head,
 * Middle and Tail in that order, then the base TypedNodeBase. With only Head and Tail set, for
 * example, the visitor receives two calls, Head then Tail, with no placeholder for Middle.
 */
using Parser.Base;

internal sealed class HeadMiddleTailNode : TypedNodeBase
{
    private SqlExpression _head;
    private DataTypeReference _middle;
    private QuotedStringLiteral _tail;

    public HeadMiddleTailNode(TextRange range) : base(range)
    {
    }

    [Child()]
    internal SqlExpression Head
    {
        get => _head;
        set
        {
            _head = value;
            if (value != null) value.SetParentNode(this);
        }
    }

    [Child()]
    internal DataTypeReference Middle
    {
        get => _middle;
        set
        {
            _middle = value;
            if (value != null) value.SetParentNode(this);
        }
    }

    [Child()]
    internal QuotedStringLiteral Tail
    {
        get => _tail;
        set
        {
            _tail = value;
            if (value != null) value.SetParentNode(this);
        }
    }

    public override string NodeName
        => StringResolver.GetString(-322543573);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Head != null)
        {
            visitor.Visit(Head);
        }

        if (Middle != null)
        {
            visitor.Visit(Middle);
        }

        if (Tail != null)
        {
            visitor.Visit(Tail);
        }

        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
