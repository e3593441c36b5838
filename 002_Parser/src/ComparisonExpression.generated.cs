/*
 * Models a Teradata comparison with left and right operand expressions, an optional string-literal
 * modifier and a negation flag. Setting any operand makes this node its parent. Visitors see Left,
 * Right and then Modifier, skipping nulls, followed by the base class's children.
 */
using Parser.Base;

internal sealed class ComparisonExpression : Parser.Teradata.Ast.Expression
{
    /// <summary>
    /// Negation is a flag on this node rather than a wrapping node, so code that inspects only the
    /// children will not see it.
    /// </summary>
    private bool negated;
    private Parser.Teradata.Ast.Expression left;
    private Parser.Teradata.Ast.Expression right;
    private StringLiteral2 modifier;

    public ComparisonExpression(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// x [NOT] LIKE pattern [ESCAPE c] as the Omni LikeExpression.
    /// </summary>
    public override Parser.Omni.Ast.Expression AsOmniExpression() => new Parser.Omni.Ast.LikeExpression(TextRange)
    {
        Expression = Left.AsOmniExpression(), Pattern = Right.AsOmniExpression(), Not = IsNegated(), Escape = Modifier?.AsOmniExpression()
    };

    internal bool IsNegated() => this.negated;

    internal void SetNegated(bool value) => this.negated = value;

    [Child] internal Parser.Teradata.Ast.Expression Left 
    {
        get => this.left;
        set
        {
            this.left = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal Parser.Teradata.Ast.Expression Right 
    {
        get => this.right;
        set
        {
            this.right = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal StringLiteral2 Modifier 
    {
        get => this.modifier;
        set
        {
            this.modifier = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322516655);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Left != null)
            visitor.Visit(Left);
        if (Right != null)
            visitor.Visit(Right);
        if (Modifier != null)
            visitor.Visit(Modifier);

        base.AcceptChildren(ref visitor);
    }
}
