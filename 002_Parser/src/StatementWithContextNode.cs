/*
 * The data-change table reference of a Db2 FROM clause (FINAL/NEW/OLD TABLE around an INSERT, UPDATE, DELETE or MERGE), stored in the table reference's Hints (Db2SemanticParser.3.cs).
 */
using Parser.Base;

internal sealed class StatementWithContextNode : AstNode
{
    public StatementWithContextNode(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(StatementWithContextNode);
}
