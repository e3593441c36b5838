/*
 * Node for the CheckConstraints bulk-load option, a flag with no value.
 */
namespace Parser.TSQL.FabricWarehouse.Ast;

public class CheckConstraintsBulkInsertSqlOption(Parser.Base.TextRange textRange) : BulkInsertSqlOption(Parser.TSQL.Base.BulkInsertOptionType.CheckConstraints, textRange)
{
}
