/*
 * One common table expression of a Teradata WITH list: Head is its name, Items the optional
 * column names in parentheses, and Tail the query after AS. The Omni converter and the binder read
 * those three; the children are visited in that order.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class ItemListNode : AstNode
{
    private IdentifierNode? _head;
    private OwnedList<IdentifierNode>? _items;
    private SubqueryExpression? _tail;

    public ItemListNode(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal IdentifierNode? Head
    {
        get => _head;
        set { _head = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<IdentifierNode> Items
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _items ??= new OwnedList<IdentifierNode>(this);
    }

    [Child]
    internal SubqueryExpression? Tail
    {
        get => _tail;
        set { _tail = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(ItemListNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Head is not null)
            visitor.Visit(Head);
        if (_items is not null)
        {
            foreach (var item in _items)
            {
                if (item is not null)
                    visitor.Visit(item);
            }
        }
        if (Tail is not null)
            visitor.Visit(Tail);
        base.AcceptChildren(ref visitor);
    }
}
