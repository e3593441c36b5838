/*
 * Node for the FireTriggers bulk-load option, a flag with no value.
 */
namespace Parser.TSQL.FabricWarehouse.Ast;

public class FireTriggersBulkInsertSqlOption(Parser.Base.TextRange textRange) : BulkInsertSqlOption(Parser.TSQL.Base.BulkInsertOptionType.FireTriggers, textRange)
{
}
