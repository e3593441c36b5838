/*
 * One WHEN clause of a MERGE statement (MergeStatement8.Actions).
 */
using Parser.Base;

internal sealed class MergeWhenClause : AstNode
{
    public MergeWhenClause(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(MergeWhenClause);
}
