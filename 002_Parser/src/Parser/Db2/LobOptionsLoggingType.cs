/*
 * LOB column option for whether changes are logged.
 */
namespace Parser.Db2;

internal enum LobOptionsLoggingType
{
    Invalid,
    Logged,
    NotLogged
}
