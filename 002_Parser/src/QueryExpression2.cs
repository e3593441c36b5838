/*
 * The body of a query expression (QueryExpressionNode.Body): a query specification in Query, or,
 * for a parenthesized query, the inner query expression in Inner4.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class QueryExpression2 : AstNode
{
    private QuerySpecification _query;
    private QueryExpression2 _inner4;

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
        base.AcceptChildren(ref visitor);
    }
}
