/*
 * Syntax-tree node for the BatchSize bulk-load option, holding its value as an optional scalar
 * expression.
 */
using Parser.TSQL.Base.Ast;

namespace Parser.TSQL.FabricWarehouse.Ast;

public class BatchSizeBulkInsertSqlOption(Parser.Base.TextRange textRange) : BulkInsertSqlOption(Parser.TSQL.Base.BulkInsertOptionType.BatchSize, textRange)
{
    public ScalarExpression? Value { get; set; }
}
