/*
 * SetStatement subtype carrying one OnOffOptionNode child, Inner, which is parented here when
 * assigned and visited before whatever the base SetStatement visits.
 */
using Parser.Base;
internal sealed class WrapperStatementNode : SetStatement
{
    private OnOffOptionNode _inner;
    public WrapperStatementNode(TextRange range) : base(range)
    {
    }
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
            visitor.Visit(Inner);
        base.AcceptChildren(ref visitor);
    }
}
