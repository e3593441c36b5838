/*
 * A general node pairing a boolean flag with a list of SqlExpression items. The list is built on
 * first read and owned by this node, while the flag is only stored. AcceptChildren visits every
 * non-null item in list order, then the base AstNode, and does not consult the flag.
 */
using System.Runtime.CompilerServices;

using Parser.Base;

internal sealed class FlaggedListNode : AstNode
{
    private bool flag__;
    private OwnedList<SqlExpression> _items;

    public FlaggedListNode(TextRange range) : base(range)
    {
    }

    internal bool GetFlag()
    {
        return flag__;
    }

    internal void SetFlag(bool value)
    {
        flag__ = value;
    }

    [Child()]
    internal OwnedList<SqlExpression> Items
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _items ?? (_items = new OwnedList<SqlExpression>(this));
    }

    public override string NodeName
        => StringResolver.GetString(-322563998);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Items != null)
        {
            foreach (var p in Items)
            {
                if (p != null) visitor.Visit(p);
            }
        }

        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
