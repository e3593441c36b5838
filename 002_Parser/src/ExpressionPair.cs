/*
 * Holds two SqlExpression children, either of which may be null. Each is linked back to this node
 * when set and visited in order, First then Second, before the base class.
 */
using Parser.Base;

internal sealed class ExpressionPair : AstNode
{
    private SqlExpression _first;
    private SqlExpression _second;

    /// <summary>
    /// The internal constructor means only this assembly can create the node.
    /// </summary>
    internal ExpressionPair(TextRange textRange) : base(textRange) { }

    [Child]
    internal SqlExpression First { get => _first; set { _first = value; value?.SetParentNode(this); } }

    [Child]
    internal SqlExpression Second { get => _second; set { _second = value; value?.SetParentNode(this); } }

    public override string NodeName => StringResolver.GetString(-322542541);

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

        base.AcceptChildren(ref visitor);
    }
}
