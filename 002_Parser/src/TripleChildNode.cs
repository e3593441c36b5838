/*
 * Holds three optional expressions in fixed positions and visits them first, second, third, then
 * the base class's children. Each setter reparents the new expression to this node, and unset
 * positions stay null and are skipped.
 */
using Parser.Base;

internal sealed class TripleChildNode : AstNode
{
    public TripleChildNode(TextRange location) : base(location) {}

    [Child]
    internal SqlExpression? First { get; set { field = value; value?.SetParentNode(this); } }

    [Child]
    internal SqlExpression? Second { get; set { field = value; value?.SetParentNode(this); } }

    [Child]
    internal SqlExpression? Third { get; set { field = value; value?.SetParentNode(this); } }

    public override string NodeName => StringResolver.GetString(-322560343);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if(First != null) visitor.Visit(First);
        if(Second != null) visitor.Visit(Second);
        if(Third != null) visitor.Visit(Third);
        base.AcceptChildren(ref visitor);
    }
}
