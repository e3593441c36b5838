/*
 * Lists the variants of a substitutable column clause; zero is Invalid, the default value.
 */
namespace Parser.Omni;

public enum SubstitutableColumnClauseType
{
    Invalid = 0,
    IsOfType = 1,
    NotSubstitutable = 2,
    Substitutable = 3
}
