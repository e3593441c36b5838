/*
 * Node for the RowsPerBatch bulk-load option, holding its value as an optional scalar expression.
 */
using Parser.TSQL.Base.Ast;

namespace Parser.TSQL.FabricWarehouse.Ast;

public class RowsPerBatchBulkInsertSqlOption(Parser.Base.TextRange textRange) : BulkInsertSqlOption(Parser.TSQL.Base.BulkInsertOptionType.RowsPerBatch, textRange)
{
    public ScalarExpression? Value { get; set; }
}
