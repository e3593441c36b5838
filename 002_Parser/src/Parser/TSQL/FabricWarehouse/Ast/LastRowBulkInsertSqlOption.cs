/*
 * Node for the LastRow bulk-load option, holding its value as an optional scalar expression.
 */
using Parser.TSQL.Base.Ast;

namespace Parser.TSQL.FabricWarehouse.Ast;

public class LastRowBulkInsertSqlOption(Parser.Base.TextRange textRange) : BulkInsertSqlOption(Parser.TSQL.Base.BulkInsertOptionType.LastRow, textRange)
{
    public ScalarExpression? Value { get; set; }
}
