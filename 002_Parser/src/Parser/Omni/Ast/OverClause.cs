/*
 * An OVER clause: Type tells which of its parts are given (a window name, an analytic clause, or a partition and/or an order).
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class OverClause(TextRange textRange) : AstNode(textRange)
{
    public OverClauseType Type { get; init; }

    [Child] public Identifier? WindowName { get; init { field = value; value?.SetParentNode(this); } }

    [Child] public AnalyticClause? AnalyticClause { get; init { field = value; value?.SetParentNode(this); } }

    [Child] public QueryPartitionClause? QueryPartition { get; set { field = value; value?.SetParentNode(this); } }

    [Child] public OrderByClause? OrderBy { get; init { field = value; value?.SetParentNode(this); } }

    public override string NodeName => nameof(OverClause);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (WindowName is not null)
            visitor.Visit(WindowName);
        if (AnalyticClause is not null)
            visitor.Visit(AnalyticClause);
        if (QueryPartition is not null)
            visitor.Visit(QueryPartition);
        if (OrderBy is not null)
            visitor.Visit(OrderBy);

        base.AcceptChildren(ref visitor);
    }
}
