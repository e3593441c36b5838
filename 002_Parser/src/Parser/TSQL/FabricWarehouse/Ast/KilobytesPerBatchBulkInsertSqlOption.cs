/*
 * Node for the KilobytesPerBatch bulk-load option, holding its value as an optional scalar
 * expression.
 */
using Parser.TSQL.Base.Ast;

namespace Parser.TSQL.FabricWarehouse.Ast;

public class KilobytesPerBatchBulkInsertSqlOption(Parser.Base.TextRange textRange) : BulkInsertSqlOption(Parser.TSQL.Base.BulkInsertOptionType.KilobytesPerBatch, textRange)
{
    public ScalarExpression? Value { get; set; }
}
