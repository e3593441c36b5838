/*
 * Holds a list of WarehouseTableOptions children that is created on first read and owned by this
 * node. Visiting hands each non-null entry to the visitor before the base node's children.
 */
using Parser.Base;
using System.Runtime.CompilerServices;

internal sealed class ItemListNode5(TextRange range) : AstNode(range)
{
    private OwnedList<WarehouseTableOptions>? _items;

    [Parser.Base.Child]
    internal OwnedList<WarehouseTableOptions> Items
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get { return _items ??= new OwnedList<WarehouseTableOptions>(this); }
    }

    public override string NodeName => StringResolver.GetString(-322518786);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Reading Items creates an empty owned list if none exists yet, so visiting allocates one
        // even on a node that never got any options.
        if (Items != null)
        {
            foreach (var child in Items)
            {
                if (child is not null)
                    visitor.Visit(child);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
