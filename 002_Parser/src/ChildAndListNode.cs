/*
 * Node holding one optional expression and a list of parenthesized nodes. The expression setter
 * parents its value, and the list is created on first read with this node as owner.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class ChildAndListNode : AstNode
{
    private OwnedList<ParenthesizedNode4> _items;
    private SqlExpression _single;

    public ChildAndListNode(TextRange textRange) : base(textRange) { }

    [Child]
    internal SqlExpression Single
    {
        get => _single;
        set
        {
            _single = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<ParenthesizedNode4> Items
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _items ??= new OwnedList<ParenthesizedNode4>(this);
    }

    public override string NodeName => StringResolver.GetString(-322557613);

    /// <summary>
    /// Visits the expression first, then each non-null list entry in order, then the base
    /// traversal.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Single != null)
        {
            visitor.Visit(Single);
        }
        if (Items != null)
        {
            foreach (ParenthesizedNode4 item in Items)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
