/*
 * The single child is typed as a simple name, not a general expression. It is reparented on
 * assignment and visited before the base class's children.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class SingleExpressionStatement2 : Statement
{
    public SingleExpressionStatement2(TextRange location) : base(location) {}

    [Child]
    internal SimpleName? Expression { get; set { field = value; value?.SetParentNode(this); } }

    public override string NodeName => StringResolver.GetString(-322537401);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if(Expression != null) visitor.Visit(Expression);
        base.AcceptChildren(ref visitor);
    }
}
