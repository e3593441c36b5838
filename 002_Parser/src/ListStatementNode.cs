/*
 * Statement node carrying an on/off flag and an ordered, owned list of child items. The flag is
 * plain state handled through IsEnabled and SetEnabled and is never visited. The list is created
 * on first read with this statement as owner, and traversal visits its non-null entries in order
 * before the base statement's children.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

#nullable enable
internal sealed class ListStatementNode : Statement
{
    private bool enabled;
    private OwnedList<FullyQualifiedNameNode> items;
    public ListStatementNode(TextRange a) : base(a)
    {
    }
    internal bool IsEnabled()
    {
        return this.enabled;
    }
    internal void SetEnabled(bool a)
    {
        this.enabled = a;
    }
    [Child]
    internal OwnedList<FullyQualifiedNameNode> Items
    {
        get
        {
            return this.items ?? (this.items = new OwnedList<FullyQualifiedNameNode>(this));
        }
    }
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322559729);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor a)
    {
        if (this.Items != null)
        {
            foreach (FullyQualifiedNameNode item in this.Items)
            {
                if (item != null)
                {
                    a.Visit(item);
                }
            }
        }
        base.AcceptChildren<TVisitor>(ref a);
    }
}
