/*
 * Holds an optional lead expression followed by two separately owned expression lists. Each list
 * is created on first access with this node as its owner. AcceptChildren visits the lead item
 * first, then Items, then OtherItems. It skips null entries and any list that was never accessed.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class ClauseListNode4 : BaseExpression
{
    private OwnedList<SqlExpression>? _items;
    private OwnedList<SqlExpression>? _otherItems;
    private SqlExpression?            _leadItem;

    public ClauseListNode4(TextRange range) : base(range) { }

    [Child]
    internal SqlExpression? LeadItem
    {
        get => _leadItem;
        set
        {
            _leadItem = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<SqlExpression> Items
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get
        {
            // Reading Items always returns a list, so callers can add to it without a null check;
            // until then the field stays null.
            _items ??= new OwnedList<SqlExpression>(this);

            return _items;
        }
    }

    [Child]
    internal OwnedList<SqlExpression> OtherItems
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get
        {
            _otherItems ??= new OwnedList<SqlExpression>(this);

            return _otherItems;
        }
    }

    public override string NodeName => "SubExpression";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (_leadItem is not null) visitor.Visit(_leadItem);

        if (_items is not null)
            foreach (SqlExpression item in _items)
                if (item is not null)
                    visitor.Visit(item);

        if (_otherItems is not null)
            foreach (SqlExpression item in _otherItems)
                if (item is not null)
                    visitor.Visit(item);

        base.AcceptChildren(ref visitor);
    }
}
