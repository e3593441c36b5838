/*
 * One entry of the item list of the node in StatementAndClauseNodes.cs that holds two names and a list of these;
 * as a CREATE / ALTER EXTERNAL LIBRARY clause, its file options in Items.
 */
using Parser.Base;

internal sealed class ItemListNode8 : AstNode
{
    private OwnedList<ExternalFileOption> _items;

    public ItemListNode8(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal OwnedList<ExternalFileOption> Items => _items ??= new OwnedList<ExternalFileOption>(this);

    public override string NodeName => nameof(ItemListNode8);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (_items != null)
            foreach (var item in _items)
                if (item != null) visitor.Visit(item);
        base.AcceptChildren(ref visitor);
    }
}
