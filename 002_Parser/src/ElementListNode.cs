/*
 * Wraps a list of TableHintNode items that is created on the first read of Items and handed this
 * node as its owner, so an untouched node holds no list.
 */
using Parser.Base;

/// <summary>
/// Represents a list of table hint nodes.
/// </summary>
internal sealed class ElementListNode(TextRange span) : AstNode(span)
{
    private OwnedList<TableHintNode>? _items;

    /// <summary>
    /// Gets the list of items.
    /// </summary>
    [Child]
    internal OwnedList<TableHintNode> Items => _items ??= new OwnedList<TableHintNode>(this);

    /// <summary>
    /// Gets the node name for tree visualization.
    /// </summary>
    public override string NodeName => "Db2Values";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Reading Items here creates the list if it is absent; items are visited in list order,
        // null entries are skipped, and the base children come after.
        if (Items is not null)
        {
            foreach (var item in Items)
            {
                if (item is not null)
                    visitor.Visit(item);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
