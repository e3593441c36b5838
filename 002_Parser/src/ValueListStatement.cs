/*
 * ALTER RESOURCE POOL name [WITH (option, ...)], written from the T-SQL parsers that build it: the
 * pool name in Header and the pool options, in order, in Items.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class ValueListStatement : Statement
{
    private SimpleName? _header;
    private OwnedList<AstNode>? _items;

    public ValueListStatement(TextRange textRange) : base(textRange) { }

    [Child]
    internal SimpleName? Header { get => _header; set { _header = value; value?.SetParentNode(this); } }

    [Child]
    internal OwnedList<AstNode> Items => _items ??= new OwnedList<AstNode>(this);

    public override string NodeName => nameof(ValueListStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (_header is not null) visitor.Visit(_header);
        if (_items is not null) foreach (var item in _items) if (item is not null) visitor.Visit(item);

        base.AcceptChildren(ref visitor);
    }
}
