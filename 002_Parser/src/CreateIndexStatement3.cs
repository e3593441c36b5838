/*
 * The statement node of CREATE CERTIFICATE, as the T-SQL parsers' statement dispatch names it (written from
 * those callers; they read nothing from it but its range and kind).
 */
using Parser.Base;

internal sealed class CreateIndexStatement3 : Parser.TSQL.Base.Ast.Statement
{
    public CreateIndexStatement3(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(CreateIndexStatement3);
}
