/*
 * The statement node of a nested CREATE (CREATE ... CREATE, the dispatch on a second CREATE), as the T-SQL parsers' statement dispatch names it (written from
 * those callers; they read nothing from it but its range and kind).
 */
using Parser.Base;

internal sealed class CreateGenericStatement : Parser.TSQL.Base.Ast.Statement
{
    public CreateGenericStatement(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(CreateGenericStatement);
}
