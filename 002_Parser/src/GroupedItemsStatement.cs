/*
 * The statement node of CREATE EXTERNAL FILE FORMAT, as the T-SQL parsers' statement dispatch names it (written from
 * those callers; they read nothing from it but its range and kind).
 */
using Parser.Base;

internal sealed class GroupedItemsStatement : Parser.TSQL.Base.Ast.Statement
{
    public GroupedItemsStatement(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(GroupedItemsStatement);
}
