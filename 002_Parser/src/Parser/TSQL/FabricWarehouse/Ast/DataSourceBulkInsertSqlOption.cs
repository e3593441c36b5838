/*
 * Node for the DataSource bulk-load option, storing its setting as an optional Identifier.
 */
using Parser.TSQL.Base.Ast;

namespace Parser.TSQL.FabricWarehouse.Ast;

public class DataSourceBulkInsertSqlOption(Parser.Base.TextRange textRange) : BulkInsertSqlOption(Parser.TSQL.Base.BulkInsertOptionType.DataSource, textRange)
{
    public Identifier? Value { get; set; }
}
