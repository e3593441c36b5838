namespace Parser.TSQL.FabricWarehouse.Ast;

/// <summary>
/// Specifies if the table history data will be cleaned up. Applies only to tables with system-versioning turned ON.
/// </summary>
public class AutoCleanupAlterTableSqlOption(Parser.Base.TextRange textRange) : AlterTableSqlOption(Parser.TSQL.Base.AlterTableOptionType.AutoCleanup, textRange)
{
}
