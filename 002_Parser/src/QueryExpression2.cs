/*
 * The body of a query expression (QueryExpressionNode.Body): a query specification in Query, or,
 * for a parenthesized query, the inner query expression in Inner4 with an optional trailing
 * clause in OrderBy; the joined clauses that follow are in Clauses. The printers write it where an
 * expression stands, so it is an expression node.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class QueryExpression2 : TypedNodeBase
{
    private QuerySpecification _query;
    private QueryExpression2 _inner4;
    private QueryOptionsNode _orderBy;
    private OwnedList<JoinClause2> _clauses;

    public QueryExpression2(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal QuerySpecification Query
    {
        get => _query;
        set { _query = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QueryExpression2 Inner4
    {
        get => _inner4;
        set { _inner4 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QueryOptionsNode OrderBy
    {
        get => _orderBy;
        set { _orderBy = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<JoinClause2> Clauses => _clauses ??= new OwnedList<JoinClause2>(this);

    /// <summary>
    /// The select items that are qualified names, in written order: those of the query
    /// specification, or of the inner query expression of a parenthesized query.
    /// </summary>
    internal IEnumerable<FullyQualifiedNameNode> GetSelectItems()
        => Inner4 != null
            ? Inner4.GetSelectItems()
            : Query?.SelectClause?.Nodes.Select(node => node.Value).OfType<FullyQualifiedNameNode>() ?? [];

    public override string NodeName => nameof(QueryExpression2);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Query != null)
            visitor.Visit(Query);
        if (Inner4 != null)
            visitor.Visit(Inner4);
        if (OrderBy != null)
            visitor.Visit(OrderBy);
        if (_clauses != null)
            foreach (var clause in _clauses)
                if (clause != null) visitor.Visit(clause);
        base.AcceptChildren(ref visitor);
    }
}
