/*
 * The statement node of CREATE DATABASE SCOPED CREDENTIAL, as the T-SQL parsers' statement dispatch names it (written from
 * those callers; they read nothing from it but its range and kind).
 */
using Parser.Base;

internal sealed class TripleBodyStatement : Parser.TSQL.Base.Ast.Statement
{
    public TripleBodyStatement(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(TripleBodyStatement);
}
