/*
 * Node with four optional children, two quoted string literals and two simple names, each set
 * through a property that records this node as parent. AcceptChildren visits them in a fixed
 * order: LeftExpression, LeftOperand, RightOperand, RightExpression. That differs from the field
 * order. Any child that is null is skipped, and the base is called last.
 */
using Parser.Base;

internal sealed class ExpressionPairNode3 : AstNode
{
    private QuotedStringLiteral myLeftExpression;
    private SimpleName myLeftOperand;
    private SimpleName myRightOperand;
    private QuotedStringLiteral myRightExpression;

    public ExpressionPairNode3(TextRange textRange) : base(textRange)
    {
    }

    [Child] internal QuotedStringLiteral LeftExpression
    {
        get => myLeftExpression;
        set
        {
            myLeftExpression = value;
            // Only the new value gets its parent set; the child it replaces is left as it was.
            value?.SetParentNode(this);
        }
    }

    [Child] internal SimpleName LeftOperand
    {
        get => myLeftOperand;
        set
        {
            myLeftOperand = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal SimpleName RightOperand
    {
        get => myRightOperand;
        set
        {
            myRightOperand = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal QuotedStringLiteral RightExpression
    {
        get => myRightExpression;
        set
        {
            myRightExpression = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322552736);

    /// <summary>
    /// This order is the order in which a visitor receives the children, so changing it changes
    /// what every tree walk over this node sees.
    /// </summary>
    public override void AcceptChildren<Visitor>(ref Visitor visitor)
    {
        {
            var child = LeftExpression;
            if (child is not null) visitor.Visit(child);
        }

        {
            var child = LeftOperand;
            if (child is not null) visitor.Visit(child);
        }

        {
            var child = RightOperand;
            if (child is not null) visitor.Visit(child);
        }

        {
            var child = RightExpression;
            if (child is not null) visitor.Visit(child);
        }

        base.AcceptChildren(ref visitor);
    }
} // class ExpressionPairNode3
