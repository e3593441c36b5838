/*
 * One constraint or item of a column in ALTER TABLE ... ALTER COLUMN (TSQL_AstNodes2501.cs Constraints; ParseAlterColumnItem/ParseColumnConstraint, not written yet).
 */
using Parser.Base;

internal sealed class AlterColumnNode2 : AstNode
{
    public AlterColumnNode2(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(AlterColumnNode2);
}
