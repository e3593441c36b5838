/*
 * The argument of DBCC SHOW_STATISTICS-style clauses: the object expression in Head, an
 * optional target name in Tail, and the WITH options in Items.
 */
using Parser.Base;

internal sealed class ArgumentListNode : AstNode
{
    private SqlExpression _head;
    private SimpleName _tail;
    private OwnedList<EmptyNode3> _items;

    public ArgumentListNode(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SqlExpression Head
    {
        get => _head;
        set { _head = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SimpleName Tail
    {
        get => _tail;
        set { _tail = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<EmptyNode3> Items => _items ??= new OwnedList<EmptyNode3>(this);

    public override string NodeName => nameof(ArgumentListNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Head != null) visitor.Visit(Head);
        if (Tail != null) visitor.Visit(Tail);
        if (_items != null)
            foreach (var item in _items)
                if (item != null) visitor.Visit(item);
        base.AcceptChildren(ref visitor);
    }
}
