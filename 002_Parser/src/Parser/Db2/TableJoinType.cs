/*
 * Join forms in a FROM clause, including the natural variants and parenthesized joined tables.
 */
namespace Parser.Db2;

internal enum TableJoinType
{
    Invalid,
    Cross,
    FullOuter,
    Inner,
    LeftOuter,
    Natural,
    NaturalLeft,
    NaturalRight,
    ParenthesizedJoinedTable,
    RightOuter
}
