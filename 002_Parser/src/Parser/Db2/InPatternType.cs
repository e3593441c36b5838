/*
 * Right side of an IN predicate, which is an expression list or a query.
 */
namespace Parser.Db2;

internal enum InPatternType
{
    Invalid,
    ExpressionList,
    Query
}
