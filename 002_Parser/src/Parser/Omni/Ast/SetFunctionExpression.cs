/*
 * Models an aggregate or analytic function call with its optional partition, ordering,
 * null-handling, OVER and analytic clauses and its argument expressions. Child properties set this
 * node as parent on init. Type, Distinction and NthValueFrom are plain values that the walk never
 * reaches.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class SetFunctionExpression(TextRange textRange) : Expression(textRange)
{
    [Child] public AnalyticClause? AnalyticClause { get; init { field = value; SetParent(value); } }

    [Child] public QueryPartitionClause? QueryPartition { get; init { field = value; SetParent(value); } }

    public ListAggOverflowClause? ListAggOverflow { get; init; }

    [Child] public OrderByClause? OrderBy { get; init { field = value; SetParent(value); } }

    [Child] public NullHandling? Nulls { get; init { field = value; SetParent(value); } }

    public KeepAnalyticFunction? Keep { get; init; }

    [Child] public Identifier Name { get; init { field = value; SetParent(value); } }

    public SetFunctionExpressionType Type { get; init; }

    public DistinctionType? Distinction { get; init; }

    public NthValueFromType NthValueFrom { get; init; }

    /// <summary>
    /// Defaults to an empty array, so a node built without arguments still walks without error. The
    /// null check in AcceptChildren only matters if null is assigned explicitly.
    /// </summary>
    [Child] public Expression[] Expressions { get; init { field = value; SetParents(value); } } = [];

    [Child] public OverClause? Over { get; init { field = value; SetParent(value); } }

    public WithinGroupClause? WithinGroup { get; set; }

    public override string NodeName => nameof(SetFunctionExpression);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (AnalyticClause != null)
            visitor.Visit(AnalyticClause);

        if (QueryPartition != null)
            visitor.Visit(QueryPartition);

        if (OrderBy != null)
            visitor.Visit(OrderBy);

        if (Nulls != null)
            visitor.Visit(Nulls);

        if (Name != null)
            visitor.Visit(Name);

        if (Over != null)
            visitor.Visit(Over);

        if (Expressions != null)
            foreach (var child in Expressions)
                if (child != null)
                    visitor.Visit(child);

        base.AcceptChildren(ref visitor);
    }

}
