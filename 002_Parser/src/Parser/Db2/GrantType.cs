/*
 * Whether a GRANT gives all privileges or an explicit list of items.
 */
namespace Parser.Db2;

internal enum GrantType
{
    Invalid,
    AllPrivileges,
    Items
}
