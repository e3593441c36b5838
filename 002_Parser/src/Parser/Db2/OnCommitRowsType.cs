/*
 * What happens to temporary table rows at commit: delete, preserve or none.
 */
namespace Parser.Db2;

internal enum OnCommitRowsType
{
    Invalid,
    Delete,
    None,
    Preserve
}
