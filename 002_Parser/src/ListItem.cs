/*
 * Pairs an IdentifierExpression with a StringLiteralNode, each optional and linked back to this
 * node when set. AcceptChildren visits the identifier first, then the string literal.
 */
using Parser.Base;

internal sealed class ListItem : AstNode
{
    private IdentifierExpression _left;
    private StringLiteralNode _right;

    public ListItem(TextRange range)
        : base(range)
    {
    }

    /// <summary>
    /// Assigning null empties the slot without any parent call.
    /// </summary>
    [Child]
    internal IdentifierExpression Left { get => _left; set { _left = value; value?.SetParentNode(this); } }

    [Child]
    internal StringLiteralNode Right { get => _right; set { _right = value; value?.SetParentNode(this); } }

    public override string NodeName => StringResolver.GetString(-322511015);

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
