/*
 * Kinds of index key item: an expression or BusinessTimeWithoutOverlaps.
 */
namespace Parser.Db2;

internal enum IndexItemType
{
    Invalid,
    BusinessTimeWithoutOverlaps,
    Expression
}
