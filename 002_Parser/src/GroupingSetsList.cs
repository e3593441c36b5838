/*
 * Node that owns an ordered list of grouping-set items and visits each non-null item in list order
 * before the base visit.
 */
#pragma warning disable nullable

internal sealed class GroupingSetsList : global::Parser.Base.AstNode
{
    private global::Parser.Base.OwnedList<global::GroupingSetItem> _items;

    public GroupingSetsList(global::Parser.Base.TextRange textRange) : base(textRange) { }

    [global::Parser.Base.Child]
    internal global::Parser.Base.OwnedList<global::GroupingSetItem> Items
    {
        // The list is created on first read with this node as owner, so the getter never returns
        // null, and even the null test in AcceptChildren creates an empty list when none existed.
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get => _items ??= new global::Parser.Base.OwnedList<global::GroupingSetItem>(this);
    }

    public override string NodeName => global::StringResolver.GetString(-322560282);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Items != null)
            foreach (var item in Items)
                if (item != null)
                    visitor.Visit(item);
        base.AcceptChildren(ref visitor);
    }
}
