/*
 * Node for the FormatFileDataSource bulk-load option, storing its setting as an optional
 * Identifier value.
 */
using Parser.TSQL.Base.Ast;

namespace Parser.TSQL.FabricWarehouse.Ast;

public class FormatFileDataSourceBulkInsertSqlOption(Parser.Base.TextRange textRange) : BulkInsertSqlOption(Parser.TSQL.Base.BulkInsertOptionType.FormatFileDataSource, textRange)
{
    public Identifier? Value { get; set; }
}
