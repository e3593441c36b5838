/*
 * One constraint or item of a column in ALTER TABLE ... ALTER COLUMN (TSQL_AstNodes2501.cs Constraints; ParseAlterColumnItem/ParseColumnConstraint, not written yet):
 * the kind of change (ADD/DROP MASKED, ROWGUIDCOL, PERSISTED, ...), which the warehouse analyzer reads.
 */
using Parser.Base;

internal sealed class AlterColumnNode2 : AstNode
{
    private Parser.TSQL.Base.AlterColumnOptionType _optionType;

    public AlterColumnNode2(TextRange textRange) : base(textRange)
    {
    }

    internal Parser.TSQL.Base.AlterColumnOptionType GetOptionType() => _optionType;
    internal void SetOptionType(Parser.TSQL.Base.AlterColumnOptionType value) { _optionType = value; }

    public override string NodeName => nameof(AlterColumnNode2);
}
