/*
 * Shapes of a fullselect: a subselect, a parenthesized fullselect or a VALUES clause.
 */
namespace Parser.Db2;

internal enum FullSelectType
{
    Invalid,
    ParenthesizedFullselect,
    Subselect,
    Values
}
