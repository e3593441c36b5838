/*
 * Node for the FirstRow bulk-load option, holding its value as an optional scalar expression.
 */
using Parser.TSQL.Base.Ast;

namespace Parser.TSQL.FabricWarehouse.Ast;

public class FirstRowBulkInsertSqlOption(Parser.Base.TextRange textRange) : BulkInsertSqlOption(Parser.TSQL.Base.BulkInsertOptionType.FirstRow, textRange)
{
    public ScalarExpression? Value { get; set; }
}
