/*
 * Pairs two Omni expressions under one node. Both properties use init accessors, so they can be
 * set only while the node is being constructed, and each is parented to this node at that point.
 * AcceptChildren visits Left before Right, then the base children.
 */
using Parser.Base;
internal sealed class ExpressionPairNode2 : AstNode
{
    private Parser.Omni.Ast.Expression _left;
    private Parser.Omni.Ast.Expression _right;
    public ExpressionPairNode2(TextRange range) : base(range)
    {
    }
    [Child]
    internal Parser.Omni.Ast.Expression Left
    {
        get => _left; 
        init
        {
            _left = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal Parser.Omni.Ast.Expression Right
    {
        get => _right; 
        init
        {
            _right = value;
            value?.SetParentNode(this);
        }
    }
    public override string NodeName => StringResolver.GetString(-322542121);
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Left != null)
            visitor.Visit(Left);
        if (Right != null)
            visitor.Visit(Right);
        base.AcceptChildren(ref visitor);
    }
}
