/*
 * The AS NODE / AS EDGE clause of a Sybase-dialect CREATE TABLE (AlterStatementParser3.ParseGraphType).
 * The parser sets the kind (NODE or EDGE) after the AS keyword through SetGraphType.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class GraphTypeNode : AstNode
{
    private GraphType _graphType;

    public GraphTypeNode(TextRange textRange) : base(textRange)
    {
    }

    internal GraphType GetGraphType() => _graphType;

    internal void SetGraphType(GraphType value) => _graphType = value;

    public override string NodeName => nameof(GraphTypeNode);
}
