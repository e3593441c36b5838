/*
 * Node pairing a fully qualified name with an expression. Each setter makes this node the parent
 * of the value it stores. AcceptChildren visits the name, then the expression, then the base
 * traversal, skipping either side when it is unset.
 */
using Parser.Base;

internal sealed class PairedChildNode2 : AstNode
{
    private FullyQualifiedNameNode _left;
    private SqlExpression _right;

    internal PairedChildNode2(TextRange textRange) : base(textRange) { }

    [Child]
    internal FullyQualifiedNameNode Left
    {
        get => _left;
        set
        {
            _left = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression Right
    {
        get => _right;
        set
        {
            _right = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322515204);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Left != null)
        {
            visitor.Visit(Left);
        }
        if (Right != null)
        {
            visitor.Visit(Right);
        }
        base.AcceptChildren(ref visitor);
    }
}
