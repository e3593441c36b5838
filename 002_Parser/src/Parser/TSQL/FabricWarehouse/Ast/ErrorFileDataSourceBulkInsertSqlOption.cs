/*
 * Node for the ErrorFileDataSource bulk-load option, storing its setting as an optional
 * Identifier.
 */
using Parser.TSQL.Base.Ast;

namespace Parser.TSQL.FabricWarehouse.Ast;

public class ErrorFileDataSourceBulkInsertSqlOption(Parser.Base.TextRange textRange) : BulkInsertSqlOption(Parser.TSQL.Base.BulkInsertOptionType.ErrorFileDataSource, textRange)
{
    public Identifier? Value { get; set; }
}
