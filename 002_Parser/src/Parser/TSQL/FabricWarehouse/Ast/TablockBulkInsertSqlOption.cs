/*
 * Node for the Tablock bulk-load option, a flag with no value.
 */
namespace Parser.TSQL.FabricWarehouse.Ast;

public class TablockBulkInsertSqlOption(Parser.Base.TextRange textRange) : BulkInsertSqlOption(Parser.TSQL.Base.BulkInsertOptionType.Tablock, textRange)
{
}
