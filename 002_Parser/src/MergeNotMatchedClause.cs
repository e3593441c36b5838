/*
 * The NOT MATCHED condition of a Db2 MERGE WHEN clause (Parser.Db2.Ast.MergeWhenClause.Condition).
 */
using Parser.Base;

internal sealed class MergeNotMatchedClause : AstNode
{
    public MergeNotMatchedClause(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(MergeNotMatchedClause);
}
