/*
 * Whether a GRANT applies to a table or to an index.
 */
namespace Parser.Db2;

internal enum GrantTargetType
{
    Invalid,
    Index,
    Table
}
