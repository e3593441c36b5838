/*
 * Says whether a subquery is parenthesized or a query block; zero is Invalid.
 */
namespace Parser.Omni;

public enum SubqueryType
{
    Invalid = 0,
    ParenthesizedSubquery = 1,
    QueryBlock = 2
}
