/*
 * Element kinds in a create-table list: a column, a table constraint, a period or a normalization.
 */
namespace Parser.Db2;

internal enum TableItemType
{
    Invalid,
    Column,
    Normalization,
    Period,
    TableConstraint
}
