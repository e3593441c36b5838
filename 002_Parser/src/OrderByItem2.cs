/*
 * One sort item: a key expression plus a sort direction and a nulls order held as plain values.
 * WindowFrame2.ToOmniOver reads all three to build Omni order-by items. AcceptChildren visits only
 * the sort key.
 */
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed class OrderByItem2 : AstNode
{
    /// <summary>
    /// Enum defaults apply until the setters run. ToOmniOver treats only Desc as descending and
    /// only First or Last as an explicit nulls order.
    /// </summary>
    private SortDirection mySortDirection;
    private NullsOrder myNullsOrder;
    private Expression mySortKey;

    public OrderByItem2(TextRange textRange) : base(textRange)
    {
    }

    internal SortDirection GetSortDirection() => mySortDirection;

    internal void SetSortDirection(SortDirection value) => mySortDirection = value;

    internal NullsOrder GetNullsOrder() => myNullsOrder;

    internal void SetNullsOrder(NullsOrder value) => myNullsOrder = value;

    [Child] internal Expression SortKey
    {
        get => mySortKey;
        set
        {
            mySortKey = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322622513);

    public override void AcceptChildren<Visitor>(ref Visitor visitor)
    {
        {
            var child = SortKey;
            if (child is not null) visitor.Visit(child);
        }

        base.AcceptChildren(ref visitor);
    }
} // class OrderByItem2
