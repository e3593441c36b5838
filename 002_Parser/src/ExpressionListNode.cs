/*
 * DB2 node holding an optional head expression followed by a lazily created list of expressions;
 * the head is parented to this node and the list is owned by it. AcceptChildren visits Head first,
 * then each non-null list item in list order, then the base class's children.
 */
using Parser.Base;
using Parser.Db2.Ast;
internal sealed class ExpressionListNode : AstNode
{
    private OwnedList<Expression> _items;
    private Expression _head;
    public ExpressionListNode(TextRange range) : base(range)
    {
    }
    [Child]
    internal Expression Head
    {
        get => _head; 
        set
        {
            _head = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal OwnedList<Expression> Items => _items ??= new(this);
    public override string NodeName => StringResolver.GetString(-322515370);
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Head != null)
            visitor.Visit(Head);
        if (Items != null)
        {
            foreach (var child in Items)
            {
                if (child != null)
                    visitor.Visit(child);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
