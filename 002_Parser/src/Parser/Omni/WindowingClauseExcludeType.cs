/*
 * Lists the EXCLUDE options of a windowing clause; zero is Invalid, the default value.
 */
namespace Parser.Omni;

public enum WindowingClauseExcludeType
{
    Invalid = 0,
    CurrentRow = 1,
    Groups = 2,
    NoOthers = 3,
    Ties = 4
}
