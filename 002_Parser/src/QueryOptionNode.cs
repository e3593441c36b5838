/*
 * One query hint of an OPTION clause (OptionClause.Options).
 */
using Parser.Base;

internal sealed class QueryOptionNode : AstNode
{
    public QueryOptionNode(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(QueryOptionNode);
}
