/*
 * Node for the FieldTerminator bulk-load option, storing its setting as an optional Identifier.
 */
using Parser.TSQL.Base.Ast;

namespace Parser.TSQL.FabricWarehouse.Ast;

public class FieldTerminatorBulkInsertSqlOption(Parser.Base.TextRange textRange) : BulkInsertSqlOption(Parser.TSQL.Base.BulkInsertOptionType.FieldTerminator, textRange)
{
    public Identifier? Value { get; set; }
}
