/*
 * An Expression subtype whose only content is one optional StringLiteral2 child. Assigning the
 * literal makes this node its parent, and visitors see only that literal, followed by the base
 * class's children.
 */
using Parser.Base;
using Parser.Teradata.Ast;

internal sealed class UnsupportedExpression2 : Expression
{
    private StringLiteral2 innerExpression;

    [Child]
    internal StringLiteral2 InnerExpression
    {
        get => innerExpression;
        set
        {
            innerExpression = value;
            value?.SetParentNode(this);
        }
    }

    public UnsupportedExpression2(TextRange range) : base(range)
    {
    }

    public override string NodeName => StringResolver.GetString(-322623279);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (innerExpression != null)
            visitor.Visit(innerExpression);
        base.AcceptChildren(ref visitor);
    }
}
