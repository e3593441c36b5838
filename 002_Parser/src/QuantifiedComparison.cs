/*
 * The right side of a quantified comparison, x op ALL | SOME | ANY (subquery): the quantifier
 * (ComparisonType), the comparison's left operand (Operand, also the comparison's Left) and the
 * subquery.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class QuantifiedComparison : TypedNodeBase
{
    private QuantifiedComparisonType _comparisonType;
    private SqlExpression _operand;
    private QueryExpressionNode _subquery;

    public QuantifiedComparison(TextRange textRange) : base(textRange)
    {
    }

    internal QuantifiedComparisonType GetComparisonType() => _comparisonType;

    internal void SetComparisonType(QuantifiedComparisonType value) => _comparisonType = value;

    [Child]
    internal SqlExpression Operand
    {
        get => _operand;
        set { _operand = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QueryExpressionNode Subquery
    {
        get => _subquery;
        set { _subquery = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(QuantifiedComparison);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Operand != null) visitor.Visit(Operand);
        if (Subquery != null) visitor.Visit(Subquery);
        base.AcceptChildren(ref visitor);
    }
}
