/*
 * Individual privileges that a GRANT can list on a table or an index.
 */
namespace Parser.Db2;

internal enum GrantItemType
{
    Invalid,
    Alter,
    Control,
    Delete,
    Index,
    Insert,
    References,
    Select,
    Update
}
