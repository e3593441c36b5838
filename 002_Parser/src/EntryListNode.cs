/*
 * A typed node whose only content is a list of TwoPartNode entries, created on first read with
 * this node as owner. AcceptChildren visits the entries in list order, skipping nulls, and then
 * the base TypedNodeBase children.
 */
using System.Runtime.CompilerServices;

using Parser.Base;

internal sealed class EntryListNode : TypedNodeBase
{
    private OwnedList<TwoPartNode> _entries;

    public EntryListNode(TextRange range) : base(range)
    {
    }

    [Child()]
    internal OwnedList<TwoPartNode> Entries
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _entries ?? (_entries = new OwnedList<TwoPartNode>(this));
    }

    public override string NodeName
        => StringResolver.GetString(-322537814);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Entries != null)
        {
            foreach (var p in Entries)
            {
                if (p != null) visitor.Visit(p);
            }
        }

        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
