/*
 * Value forms of a partition ending bound: an expression, MINVALUE or MAXVALUE.
 */
namespace Parser.Db2;

internal enum EndingClauseItemType
{
    Invalid,
    Expression,
    MaxValue,
    MinValue
}
