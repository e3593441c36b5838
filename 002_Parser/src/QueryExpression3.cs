/*
 * The protocol part of a CREATE / ALTER ENDPOINT ... AS { TCP | HTTP } ( ... ) statement (the
 * JoinType slot of the endpoint node, the Options of BulkLoadNode). Its callers read nothing from
 * it but its range.
 */
using Parser.Base;

internal sealed class QueryExpression3 : AstNode
{
    public QueryExpression3(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(QueryExpression3);
}
