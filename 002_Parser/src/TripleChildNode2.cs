/*
 * Db2 node with three optional children: a Db2 statement, an item list and an argument list. Each
 * setter stores its node and makes this node its parent, and assigning null just empties the slot.
 * AcceptChildren visits First, Second and Third in that order, skipping unset ones, and then runs
 * the base traversal.
 */
using Parser.Base;

internal sealed class TripleChildNode2 : AstNode
{
    private Parser.Db2.Ast.Statement _first;
    private ItemListNode9 _second;
    private ArgumentListNode2 _third;

    public TripleChildNode2(TextRange textRange) : base(textRange) { }

    [Child]
    internal Parser.Db2.Ast.Statement First
    {
        get => _first;
        set
        {
            _first = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal ItemListNode9 Second
    {
        get => _second;
        set
        {
            _second = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal ArgumentListNode2 Third
    {
        get => _third;
        set
        {
            _third = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322516941);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (First != null)
        {
            visitor.Visit(First);
        }
        if (Second != null)
        {
            visitor.Visit(Second);
        }
        if (Third != null)
        {
            visitor.Visit(Third);
        }
        base.AcceptChildren(ref visitor);
    }
}
