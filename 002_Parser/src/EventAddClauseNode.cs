/*
 * Holds an optional qualified-name header and a list of PairNode8 items. The visitor reaches the
 * header first, then each non-null item in list order, and the base class last.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class EventAddClauseNode : AstNode
{
    private OwnedList<PairNode8> _items;
    private FullyQualifiedNameNode _header;

    public EventAddClauseNode(TextRange range)
        : base(range)
    {
    }

    [Child]
    internal FullyQualifiedNameNode Header { get => _header; set { _header = value; value?.SetParentNode(this); } }

    [Child]
    internal OwnedList<PairNode8> Items
    {
        // The list is created on first read with this node as owner, so this getter never returns
        // null, even when AcceptChildren reads it.
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _items ?? (_items = new OwnedList<PairNode8>(this));
    }

    public override string NodeName => StringResolver.GetString(-322559165);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Header != null)
        {
            visitor.Visit(Header);
        }

        if (Items != null)
        {
            foreach (var n in Items)
            {
                if (n != null)
                    visitor.Visit(n);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
