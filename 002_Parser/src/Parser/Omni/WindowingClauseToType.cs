/*
 * Lists the end bounds of a windowing clause; values 1 to 3 match the start-bound list.
 */
namespace Parser.Omni;

public enum WindowingClauseToType
{
    Invalid = 0,
    CurrentRow = 1,
    ExpressionFollowing = 2,
    ExpressionPreceding = 3,
    UnboundedFollowing = 4
}
