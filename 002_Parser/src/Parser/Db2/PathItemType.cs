/*
 * Items allowed in a path list, such as the system path, the current path, the user or an
 * expression.
 */
namespace Parser.Db2;

internal enum PathItemType
{
    Invalid,
    CurrentPackagePath,
    CurrentPath,
    Expression,
    SystemPath,
    User
}
