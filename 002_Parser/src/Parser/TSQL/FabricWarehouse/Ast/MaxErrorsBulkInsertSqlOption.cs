/*
 * Node for the MaxErrors bulk-load option, holding its value as an optional scalar expression.
 */
using Parser.TSQL.Base.Ast;

namespace Parser.TSQL.FabricWarehouse.Ast;

public class MaxErrorsBulkInsertSqlOption(Parser.Base.TextRange textRange) : BulkInsertSqlOption(Parser.TSQL.Base.BulkInsertOptionType.MaxErrors, textRange)
{
    public ScalarExpression? Value { get; set; }
}
