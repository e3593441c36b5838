/*
 * LOB column option for whether storage is compacted.
 */
namespace Parser.Db2;

internal enum LobOptionsCompactingType
{
    Invalid,
    Compact,
    NotCompact
}
