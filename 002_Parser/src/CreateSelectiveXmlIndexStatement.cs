/*
 * The statement node of CREATE SELECTIVE XML INDEX, as the T-SQL parsers' statement dispatch names it (written from
 * those callers; they read nothing from it but its range and kind).
 */
using Parser.Base;

internal sealed class CreateSelectiveXmlIndexStatement : Parser.TSQL.Base.Ast.Statement
{
    public CreateSelectiveXmlIndexStatement(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(CreateSelectiveXmlIndexStatement);
}
