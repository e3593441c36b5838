/*
 * The statement node of OPEN SYMMETRIC KEY, as the T-SQL parsers' statement dispatch names it (written from
 * those callers; they read nothing from it but its range and kind).
 */
using Parser.Base;

internal sealed class DecryptionClauseStatement : Parser.TSQL.Base.Ast.Statement
{
    public DecryptionClauseStatement(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(DecryptionClauseStatement);
}
