/*
 * Node holding a left child and a right child, each reparented to this node when assigned.
 * Traversal visits left before right, skipping whichever is null, then the base node's children.
 * With both set, a visitor receives left, right, then the base children.
 */
using Parser.Base;

#nullable enable
internal sealed class PairNode3 : AstNode
{
    private SimpleName left;
    private SimpleName right;
    public PairNode3(TextRange a) : base(a)
    {
    }
    [Child]
    internal SimpleName Left
    {
        set
        {
            this.left = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.left;
        }
    }
    [Child]
    internal SimpleName Right
    {
        set
        {
            this.right = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.right;
        }
    }
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322553653);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor a)
    {
        if (this.Left != null) { a.Visit(this.Left); }
        if (this.Right != null) { a.Visit(this.Right); }
        base.AcceptChildren<TVisitor>(ref a);
    }
}
