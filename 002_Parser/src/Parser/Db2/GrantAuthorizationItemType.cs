/*
 * Grantee kinds in a GRANT: Group, Index, Public, Role and User.
 */
namespace Parser.Db2;

internal enum GrantAuthorizationItemType
{
    Invalid,
    Group,
    Index,
    Public,
    Role,
    User
}
