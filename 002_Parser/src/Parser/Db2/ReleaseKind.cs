/*
 * Target of a RELEASE: a savepoint, all connections, the current one or a named connection.
 */
namespace Parser.Db2;

internal enum ReleaseKind
{
    Invalid,
    Savepoint,
    All,
    Current,
    Connection
}
