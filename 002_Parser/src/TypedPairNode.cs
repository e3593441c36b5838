/*
 * An expression with a data type (Key, Value) and an optional name after it (Inner).
 */
using Parser.Base;

/// <summary>
/// Holds three optional children: an expression, its data type and a trailing name, each made a
/// child of this node when set to a non-null value. As a TypedNodeBase it is itself a
/// SqlExpression. AcceptChildren visits Key, Value and Inner in that order, then the base node.
/// </summary>
internal sealed class TypedPairNode : TypedNodeBase
{
    private SqlExpression _key;
    private DataTypeReference _value;
    private SimpleName _inner;

    public TypedPairNode(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SqlExpression Key
    {
        get => _key;
        set { _key = value; value?.SetParentNode(this); }
    }

    [Child]
    internal DataTypeReference Value
    {
        get => _value;
        set { _value = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SimpleName Inner
    {
        get => _inner;
        set { _inner = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(TypedPairNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Key != null) visitor.Visit(Key);
        if (Value != null) visitor.Visit(Value);
        if (Inner != null) visitor.Visit(Inner);
        base.AcceptChildren(ref visitor);
    }
}
