/*
 * Which connections a DISCONNECT closes: all of them, the current one or a named connection.
 */
namespace Parser.Db2;

internal enum DisconnectKind
{
    Invalid,
    All,
    Current,
    Connection
}
