/*
 * The statement node of BEGIN DIALOG, as the T-SQL parsers' statement dispatch names it (written from
 * those callers; they read nothing from it but its range and kind).
 */
using Parser.Base;

internal sealed class ConditionalRoutineStatement : Parser.TSQL.Base.Ast.Statement
{
    public ConditionalRoutineStatement(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(ConditionalRoutineStatement);
}
