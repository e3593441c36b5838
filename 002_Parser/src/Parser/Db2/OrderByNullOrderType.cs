/*
 * Placement of nulls in ORDER BY, which is first or last.
 */
namespace Parser.Db2;

internal enum OrderByNullOrderType
{
    Invalid,
    NullsFirst,
    NullsLast
}
