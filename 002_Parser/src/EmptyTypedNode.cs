/*
 * A literal token with an optional name after it (Inner).
 */
using Parser.Base;

internal sealed class EmptyTypedNode : TypedNodeBase
{
    private SimpleName _inner;

    public EmptyTypedNode(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SimpleName Inner
    {
        get => _inner;
        set { _inner = value; value?.SetParentNode(this); }
    }

    /// <summary>
    /// A node with no source text: the empty (NULL) default of a nullable column.
    /// </summary>
    internal static EmptyTypedNode CreateEmptyNode() => new EmptyTypedNode(TextRange.Empty);

    public override string NodeName => nameof(EmptyTypedNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Inner != null) visitor.Visit(Inner);
        base.AcceptChildren(ref visitor);
    }
}
