/*
 * Node for the DataFileType bulk-load option, storing its setting as an optional Identifier.
 */
using Parser.TSQL.Base.Ast;

namespace Parser.TSQL.FabricWarehouse.Ast;

public class DataFileTypeBulkInsertSqlOption(Parser.Base.TextRange textRange) : BulkInsertSqlOption(Parser.TSQL.Base.BulkInsertOptionType.DataFileType, textRange)
{
    public Identifier? Value { get; set; }
}
