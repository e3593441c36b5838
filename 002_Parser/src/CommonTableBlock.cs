/*
 * Groups an optional head name with an ordered list of Marker items. Setting Head attaches it to
 * this block. The Items list is created on first read with the block as its owner. AcceptChildren
 * visits the head first, then every non-null item in order, then the base class's children.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class CommonTableBlock : AstNode
{
    private OwnedList<Marker>? _items;
    private SimpleName? _head;

    public CommonTableBlock(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SimpleName? Head
    {
        get => _head;
        set
        {
            _head = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<Marker> Items
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _items ??= new OwnedList<Marker>(this);
    }

    public override string NodeName => StringResolver.GetString(-322557015);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Head != null) visitor.Visit(Head);
        if (Items != null)
            foreach (var child in Items)
            {
                if (child != null) visitor.Visit(child);
            }

        base.AcceptChildren(ref visitor);
    }
}
