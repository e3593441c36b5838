/*
 * Node for the KeepIdentity bulk-load option, a flag with no value.
 */
namespace Parser.TSQL.FabricWarehouse.Ast;

public class KeepIdentityBulkInsertSqlOption(Parser.Base.TextRange textRange) : BulkInsertSqlOption(Parser.TSQL.Base.BulkInsertOptionType.KeepIdentity, textRange)
{
}
