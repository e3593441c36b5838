/*
 * A SetStatement subtype carrying one on-off option child. Its setter parents the child to this
 * node, and AcceptChildren visits it before the base SetStatement traversal.
 */
using Parser.Base;

internal sealed class WrappedNode3 : SetStatement
{
    private OnOffOptionNode _inner;

    public WrappedNode3(TextRange textRange) : base(textRange) { }

    [Child]
    internal OnOffOptionNode Inner
    {
        get => _inner;
        set
        {
            _inner = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322515282);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Inner != null)
        {
            visitor.Visit(Inner);
        }
        base.AcceptChildren(ref visitor);
    }
}
