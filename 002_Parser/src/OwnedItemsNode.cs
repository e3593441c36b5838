/*
 * A parenthesized, comma-separated list of expressions; the printers read it through GetItems.
 * The list is created empty on first read and parents its items to this node.
 */
using Parser.Base;

internal sealed class OwnedItemsNode : AstNode
{
    private OwnedList<SqlExpression> _items;

    public OwnedItemsNode(TextRange textRange) : base(textRange)
    {
    }

    internal OwnedList<SqlExpression> GetItems() => _items ??= new OwnedList<SqlExpression>(this);

    public override string NodeName => nameof(OwnedItemsNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (_items != null)
            foreach (var item in _items)
                if (item != null) visitor.Visit(item);
        base.AcceptChildren(ref visitor);
    }
}
