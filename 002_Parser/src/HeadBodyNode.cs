/*
 * Pairs an expression with a data type reference on a TypedNodeBase. Each slot takes ownership of
 * its non-null value. AcceptChildren visits Head before Body, skipping nulls, and then defers to
 * the base for anything it owns.
 */
using Parser.Base;

internal sealed class HeadBodyNode : TypedNodeBase
{
    private SqlExpression _head;
    private DataTypeReference _body;

    public HeadBodyNode(TextRange range) : base(range)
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
    internal DataTypeReference Body
    {
        get => _body;
        set
        {
            _body = value;
            if (value != null) value.SetParentNode(this);
        }
    }

    public override string NodeName
        => StringResolver.GetString(-322544126);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Head != null)
        {
            visitor.Visit(Head);
        }

        if (Body != null)
        {
            visitor.Visit(Body);
        }

        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
