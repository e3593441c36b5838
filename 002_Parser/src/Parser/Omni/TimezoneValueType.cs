/*
 * Says whether a time zone is local or given by an expression; zero is Invalid.
 */
namespace Parser.Omni;

public enum TimezoneValueType
{
    Invalid = 0,
    Local = 1,
    Expression = 2
}
