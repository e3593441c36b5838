/*
 * The statement node of CREATE MESSAGE TYPE, as the T-SQL parsers' statement dispatch names it (written from
 * those callers; they read nothing from it but its range and kind).
 */
using Parser.Base;

internal sealed class ThreeOperandStatement : Parser.TSQL.Base.Ast.Statement
{
    public ThreeOperandStatement(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(ThreeOperandStatement);
}
