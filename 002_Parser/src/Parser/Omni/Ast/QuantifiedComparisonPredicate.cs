/*
 * A comparison against a quantified subquery: expression, operator, ALL or SOME, and the
 * quantified expression.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

/// <summary>
/// Represents a comparison of an expression against a quantified expression. The operator and the
/// ALL/SOME kind are stored as enum values. Unlike most nodes here, its properties have set
/// accessors, so they can be reassigned after construction, and each assignment makes this node the
/// new value's parent.
/// </summary>
public sealed class QuantifiedComparisonPredicate(TextRange textRange) : Expression(textRange)
{
    [Child] public Expression? Expression { get; set { field = value; value?.SetParentNode(this); } }

    /// <summary>
    /// ComparisonOperator and ComparisonType are plain enums and are not visited.
    /// </summary>
    public OperatorType ComparisonOperator { get; set; }

    public QuantifiedComparisonType ComparisonType { get; set; }

    [Child] public Expression? QuantifiedExpression { get; set { field = value; value?.SetParentNode(this); } }

    public override string NodeName => nameof(QuantifiedComparisonPredicate);

    /// <summary>
    /// Visits Expression before QuantifiedExpression, then calls the base AcceptChildren.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression is not null)
            visitor.Visit(Expression);
        if (QuantifiedExpression is not null)
            visitor.Visit(QuantifiedExpression);

        base.AcceptChildren(ref visitor);
    }
}
