/*
 * Node made of a head expression followed by an owned list of option items. The head is reparented
 * when set, and the list is created on first read with this node as owner. Visitors see the head,
 * then each non-null item in list order, then the base node's children.
 */
using Parser.Base;

#nullable enable
internal sealed class ListedNode : AstNode
{
    private OwnedList<OptionNode> items;
    private SqlExpression head;
    public ListedNode(TextRange a) : base(a)
    {
    }
    [Child]
    internal SqlExpression Head
    {
        set
        {
            this.head = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.head;
        }
    }
    [Child]
    internal OwnedList<OptionNode> Items
    {
        get
        {
            return this.items ?? (this.items = new OwnedList<OptionNode>(this));
        }
    }
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322557591);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor a)
    {
        if (this.Head != null) { a.Visit(this.Head); }
        if (this.Items != null)
        {
            foreach (var childItem in this.Items)
                if (childItem != null) { a.Visit(childItem); }
        }
        base.AcceptChildren<TVisitor>(ref a);
    }
}
