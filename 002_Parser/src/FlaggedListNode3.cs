/*
 * Node holding two independent booleans, enabled and required, and an owned list of boundary-spec
 * items. The flags are plain state, set and read through their own methods and never visited. The
 * list is created on first read with this node as owner. Traversal visits the non-null items in
 * list order, then the base node's children.
 */
using Parser.Base;

#nullable enable
internal sealed class FlaggedListNode3 : AstNode
{
    private bool enabled;
    private bool required;
    private OwnedList<BoundarySpecItemNode> items;
    public FlaggedListNode3(TextRange a) : base(a)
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
    internal bool IsRequired()
    {
        return this.required;
    }
    internal void SetRequired(bool a)
    {
        this.required = a;
    }
    [Child]
    internal OwnedList<BoundarySpecItemNode> Items
    {
        get
        {
            return this.items ?? (this.items = new OwnedList<BoundarySpecItemNode>(this));
        }
    }
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322515333);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor a)
    {
        if (this.Items != null)
        {
            foreach (BoundarySpecItemNode item in this.Items)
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
