/*
 * A GROUPING SETS clause of a GROUP BY: one ItemListNode6 per set in Items (AstConverter maps it
 * to and from Omni.Ast.GroupingSetsClause).
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class CompositeNode : AstNode
{
    private OwnedList<ItemListNode6> _items;

    public CompositeNode(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal OwnedList<ItemListNode6> Items
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _items ??= new OwnedList<ItemListNode6>(this);
    }

    public override string NodeName => nameof(CompositeNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (_items != null)
        {
            foreach (var item in _items)
            {
                if (item != null)
                    visitor.Visit(item);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
