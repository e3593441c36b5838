/*
 * Kinds of the ALTER TABLE options that the warehouse dialect's AlterTableSqlOption nodes carry,
 * written from those callers. Invalid at 0, as in the other option enums.
 */
namespace Parser.TSQL.Base;

public enum AlterTableOptionType
{
    Invalid,
    AutoCleanup,
    ChangeRetention,
}
