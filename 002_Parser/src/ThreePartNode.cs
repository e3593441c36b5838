/*
 * Joins three optional children: an expression, a data type and a qualified name. It visits them
 * left, middle, right, then the base class's children. Any child that is absent is simply skipped.
 */
using Parser.Base;
using Parser.Teradata.Ast;

internal sealed class ThreePartNode : AstNode
{
    public ThreePartNode(TextRange location) : base(location) {}

    [Child]
    internal Expression? Left { get; set { field = value; value?.SetParentNode(this); } }

    [Child]
    internal DataTypeNode2? Middle { get; set { field = value; value?.SetParentNode(this); } }

    [Child]
    internal QualifiedNameExpression? Right { get; set { field = value; value?.SetParentNode(this); } }

    public override string NodeName => StringResolver.GetString(-322621237);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if(Left != null) visitor.Visit(Left);
        if(Middle != null) visitor.Visit(Middle);
        if(Right != null) visitor.Visit(Right);
        base.AcceptChildren(ref visitor);
    }
}
