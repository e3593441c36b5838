/*
 * ALTER USER: the user name in Header and the WITH items in Items.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class BlockStatement5 : Statement
{
    private SimpleName _header;
    /// <summary>
    /// Created lazily on the first read of Items and owned by this statement.
    /// </summary>
    private OwnedList<AlterUserNode> _items;

    public BlockStatement5(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SimpleName Header
    {
        get => _header;
        // A non-null user name is made a child of this statement on assignment.
        set { _header = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<AlterUserNode> Items => _items ??= new OwnedList<AlterUserNode>(this);

    public override string NodeName => nameof(BlockStatement5);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Header != null) visitor.Visit(Header);
        // Uses the field, so a statement without WITH items is walked without creating a list.
        // Null entries are skipped, and the rest are visited after Header in list order.
        if (_items != null)
            foreach (var item in _items)
                if (item != null) visitor.Visit(item);
        base.AcceptChildren(ref visitor);
    }
}
