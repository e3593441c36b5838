/*
 * Node for the FormatFile bulk-load option, storing its setting as an optional Identifier.
 */
using Parser.TSQL.Base.Ast;

namespace Parser.TSQL.FabricWarehouse.Ast;

public class FormatFileBulkInsertSqlOption(Parser.Base.TextRange textRange) : BulkInsertSqlOption(Parser.TSQL.Base.BulkInsertOptionType.FormatFile, textRange)
{
    public Identifier? Value { get; set; }
}
