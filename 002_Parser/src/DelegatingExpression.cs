/*
 * A T-SQL expression that stands for the one it wraps (Inner6): SqlExpression.WrapJoinOperands
 * uses it to keep an operand together, and the converters wrap a query or a condition in it.
 */
using Parser.Base;

internal sealed class DelegatingExpression : SqlExpression
{
    private SqlExpression _inner6;

    public DelegatingExpression(TextRange range) : base(range)
    {
    }

    [Child]
    internal SqlExpression Inner6
    {
        get => _inner6;
        set
        {
            _inner6 = value;
            value?.SetParentNode(this);
        }
    }

    internal static DelegatingExpression Wrap(SqlExpression expression)
        => new(expression.TextRange) { Inner6 = expression };

    public override object Evaluate() => Inner6.Evaluate();

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Inner6 != null)
            visitor.Visit(Inner6);
        base.AcceptChildren(ref visitor);
    }

    public override string NodeName => nameof(DelegatingExpression);
}
