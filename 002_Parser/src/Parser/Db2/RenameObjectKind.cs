/*
 * Objects a RENAME can target, where Table is zero, so an unset kind reads as Table.
 */
namespace Parser.Db2;

internal enum RenameObjectKind
{
    Table,
    Index,
    Column,
    Tablespace,
    Stogroup
}
