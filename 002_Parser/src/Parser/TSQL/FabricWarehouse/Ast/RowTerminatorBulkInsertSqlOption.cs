/*
 * Node for the RowTerminator bulk-load option, storing its setting as an optional Identifier.
 */
using Parser.TSQL.Base.Ast;

namespace Parser.TSQL.FabricWarehouse.Ast;

public class RowTerminatorBulkInsertSqlOption(Parser.Base.TextRange textRange) : BulkInsertSqlOption(Parser.TSQL.Base.BulkInsertOptionType.RowTerminator, textRange)
{
    public Identifier? Value { get; set; }
}
