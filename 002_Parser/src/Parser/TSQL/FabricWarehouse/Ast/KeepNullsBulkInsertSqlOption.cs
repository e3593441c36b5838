/*
 * Node for the KeepNulls bulk-load option, a flag with no value.
 */
namespace Parser.TSQL.FabricWarehouse.Ast;

public class KeepNullsBulkInsertSqlOption(Parser.Base.TextRange textRange) : BulkInsertSqlOption(Parser.TSQL.Base.BulkInsertOptionType.KeepNulls, textRange)
{
}
