/*
 * The condition list of the node in AstNodes.cs that holds it as Condition; as the WITH list of
 * CREATE VIEW, its view attributes in Entries.
 */
using Parser.Base;

internal sealed class ExpressionList : AstNode
{
    private OwnedList<ViewAttributeNode> _entries;

    public ExpressionList(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal OwnedList<ViewAttributeNode> Entries => _entries ??= new OwnedList<ViewAttributeNode>(this);

    public override string NodeName => nameof(ExpressionList);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (_entries != null)
            foreach (var item in _entries)
                if (item != null) visitor.Visit(item);
        base.AcceptChildren(ref visitor);
    }
}
