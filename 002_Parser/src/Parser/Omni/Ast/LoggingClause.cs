/*
 * Carries only a LoggingClauseType value and has no child nodes to link or visit.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public class LoggingClause(TextRange textRange) : AstNode(textRange)
{
    public LoggingClauseType Type { get; init; }
    public override string NodeName => NodeNameProvider.GetString(-322540279);
}
