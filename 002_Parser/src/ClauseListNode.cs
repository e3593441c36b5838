/*
 * Holds an optional header expression followed by a lazily created list of query-option entries.
 * Visiting goes to the header first, then each non-null entry, then the base class's children.
 */
using Parser.Base;

internal sealed class ClauseListNode : TypedNodeBase
{
    public ClauseListNode(TextRange location) : base(location) {}

    [Child]
    internal SqlExpression? Header { get; set { field = value; value?.SetParentNode(this); } }

    [Child]
    internal OwnedList<QueryOptionsNode> Entries => field ?? (field = new(this));

    public override string NodeName => StringResolver.GetString(-322531894);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if(Header != null) visitor.Visit(Header);

        if(Entries != null) foreach(var child in Entries)
        {
            if(child != null) visitor.Visit(child);
        }
        base.AcceptChildren(ref visitor);
    }
}
