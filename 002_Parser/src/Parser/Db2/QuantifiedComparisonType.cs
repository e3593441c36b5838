/*
 * Quantifier of a comparison against a subquery, which is ALL or SOME.
 */
namespace Parser.Db2;

internal enum QuantifiedComparisonType
{
    Invalid,
    All,
    Some
}
