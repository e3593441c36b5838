/*
 * The AS NODE / AS EDGE clause of a SQL Server CREATE TABLE (ParseGraphType in AlterStatementParserParse.cs).
 * The parser sets the kind (NODE or EDGE) after the AS keyword through SetGraphType.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class GraphTypeNode2 : AstNode
{
    private GraphType _graphType;

    public GraphTypeNode2(TextRange textRange) : base(textRange)
    {
    }

    internal GraphType GetGraphType() => _graphType;

    internal void SetGraphType(GraphType value) => _graphType = value;

    public override string NodeName => nameof(GraphTypeNode2);
}
