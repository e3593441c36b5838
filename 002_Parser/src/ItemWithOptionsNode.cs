/*
 * One option of CREATE EXTERNAL FILE FORMAT: the option name in Header, a string value in
 * Expression, or the nested format options in Items.
 */
using Parser.Base;

internal sealed class ItemWithOptionsNode : AstNode
{
    private SimpleName _header;
    private QuotedStringLiteral _expression;
    private OwnedList<ColumnDefinitionNode6> _items;

    public ItemWithOptionsNode(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SimpleName Header
    {
        get => _header;
        set { _header = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QuotedStringLiteral Expression
    {
        get => _expression;
        set { _expression = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<ColumnDefinitionNode6> Items => _items ??= new OwnedList<ColumnDefinitionNode6>(this);

    public override string NodeName => nameof(ItemWithOptionsNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Header != null) visitor.Visit(Header);
        if (Expression != null) visitor.Visit(Expression);
        if (_items != null)
            foreach (var item in _items)
                if (item != null) visitor.Visit(item);
        base.AcceptChildren(ref visitor);
    }
}
