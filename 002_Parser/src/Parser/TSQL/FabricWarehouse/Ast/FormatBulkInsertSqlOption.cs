/*
 * Node for the Format bulk-load option; its optional Value is an Identifier.
 */
using Parser.TSQL.Base.Ast;

namespace Parser.TSQL.FabricWarehouse.Ast;

public class FormatBulkInsertSqlOption(Parser.Base.TextRange textRange) : BulkInsertSqlOption(Parser.TSQL.Base.BulkInsertOptionType.Format, textRange)
{
    public Identifier? Value { get; set; }
}
