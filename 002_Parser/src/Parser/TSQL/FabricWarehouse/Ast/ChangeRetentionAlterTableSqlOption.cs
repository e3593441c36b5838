/*
 * Syntax-tree node for the ChangeRetention table option. The base constructor fixes its option
 * type, and it adds an optional RetentionPeriod scalar expression that stays null until assigned.
 */
using Parser.TSQL.Base.Ast;

namespace Parser.TSQL.FabricWarehouse.Ast;

/// <summary>
/// Specifies one or more properties for the temporal history retention policy. The retention policy allows automatic cleanup of historical data after a defined retention period.
/// </summary>
public class ChangeRetentionAlterTableSqlOption(Parser.Base.TextRange textRange) : AlterTableSqlOption(Parser.TSQL.Base.AlterTableOptionType.ChangeRetention, textRange)
{
    public ScalarExpression? RetentionPeriod { get; set; }
}
