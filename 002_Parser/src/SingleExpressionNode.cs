/*
 * A table or index option that holds one value (FILLFACTOR, the compression option).
 */
using Parser.Base;

internal sealed class SingleExpressionNode : AstNode
{
    public SingleExpressionNode(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(SingleExpressionNode);

    /// <summary>The option's value.</summary>
    [Child]
    internal SqlExpression Expression
    {
        get;
        set { field = value; value?.SetParentNode(this); }
    }

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression != null) visitor.Visit(Expression);
        base.AcceptChildren(ref visitor);
    }
}
