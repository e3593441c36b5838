/*
 * Says whether a WHERE clause is an expression or a current-of-cursor test; zero is Invalid.
 */
namespace Parser.Omni;

public enum WhereType
{
    Invalid = 0,
    Expression = 1,
    CurrentOfCursor = 2
}
