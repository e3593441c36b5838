/*
 * Holds an IS NULL test and converts both ways between it and the common IsNullExpression,
 * carrying the operand and the negation flag over in each direction.
 */
using Parser.Base;
using Parser.Omni.Ast;

#nullable disable

namespace Parser.Db2.Ast;

internal sealed class IsNullPredicate : Expression
{
    /// <summary>
    /// Chains to the range constructor first, then converts the operand back into this dialect's
    /// expression and copies Not. An IS NOT NULL input therefore gives negated true.
    /// </summary>
    internal IsNullPredicate(IsNullExpression expression) : this(expression.TextRange)
    {
        Operand = Expression.FromOmniExpression(expression.Expression);
        SetNegated(expression.Not);
    }

    public IsNullPredicate(TextRange TextRange) : base(TextRange)
    {
    }

    private bool negated;

    /// <summary>
    /// Operand must be set, since it is dereferenced without a check. The result's Not mirrors the
    /// negation flag.
    /// </summary>
    internal IsNullExpression ToOmniIsNull()
    {
        return new IsNullExpression(TextRange)
        {
            Expression = Operand.AsOmniExpression(),
            Not = IsNegated()
        };
    }

    public override Omni.Ast.Expression AsOmniExpression()
    {
        return ToOmniIsNull();
    }

    internal bool IsNegated()
    {
        return negated;
    }

    internal void SetNegated(bool isNegated)
    {
        negated = isNegated;
    }

    private Expression operand;

    [Child]
    internal Expression Operand { get => operand; set { operand = value; value?.SetParentNode(this); } }

    public override string NodeName => StringResolver.GetString(-322516600);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Operand is not null) visitor.Visit(Operand);
        base.AcceptChildren(ref visitor);
    }
}
