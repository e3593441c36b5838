/*
 * Models a test expression compared against a subquery, a list of value expressions, or both.
 * Three kind values hold the quantified comparison type, the operator and the IN form. These kinds
 * are plain fields outside the child walk. Visiting goes TestExpression, then Subquery, then each
 * non-null value, then the base children.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed class QuantifiedInExpression : Expression
{
    private QuantifiedComparisonType _quantifiedComparisonType;
    private OperatorType _operatorType;
    private InExpressionType _inExpressionType;
    private OwnedList<Expression>? _values;
    private Expression? _testExpression;
    private SubqueryExpression? _subquery;

    public QuantifiedInExpression(TextRange textRange) : base(textRange) { }

    internal QuantifiedComparisonType GetQuantifiedComparisonType() => _quantifiedComparisonType;
    internal void SetQuantifiedComparisonType(QuantifiedComparisonType value) => _quantifiedComparisonType = value;

    internal OperatorType GetOperatorType() => _operatorType;
    internal void SetOperatorType(OperatorType value) => _operatorType = value;

    internal InExpressionType GetInExpressionType() => _inExpressionType;
    internal void SetInExpressionType(InExpressionType value) => _inExpressionType = value;

    [Child]
    internal Expression? TestExpression
    {
        get => _testExpression;
        set
        {
            _testExpression = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Subquery and Values can both be filled, because this node does not enforce one or the other;
    /// the walk visits the subquery before any list entry.
    /// </summary>
    [Child]
    internal SubqueryExpression? Subquery
    {
        get => _subquery;
        set
        {
            _subquery = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<Expression> Values
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _values ??= new(this);
    }

    public override string NodeName => StringResolver.GetString(-322515666);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (TestExpression != null)
            visitor.Visit(TestExpression);

        if (Subquery != null)
            visitor.Visit(Subquery);

        foreach (Expression value in Values)
        {
            if (value != null)
                visitor.Visit(value);
        }

        base.AcceptChildren(ref visitor);
    }
}
