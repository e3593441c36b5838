/*
 * BY clause of a REVOKE, where None is zero and is separate from All and Grantor.
 */
namespace Parser.Db2;

internal enum RevokeByType
{
    None,
    All,
    Grantor
}
