/*
 * The statement node of KILL QUERY NOTIFICATION SUBSCRIPTION, as the T-SQL parsers' statement dispatch names it (written from
 * those callers; they read nothing from it but its range and kind).
 */
using Parser.Base;

internal sealed class RestoreOptionStatement : Parser.TSQL.Base.Ast.Statement
{
    public RestoreOptionStatement(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(RestoreOptionStatement);
}
