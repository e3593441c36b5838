/*
 * Lists the start bounds of a windowing clause; value 4 is UnboundedPreceding here but
 * UnboundedFollowing in the end-bound list.
 */
namespace Parser.Omni;

public enum WindowingClauseFromType
{
    Invalid = 0,
    CurrentRow = 1,
    ExpressionFollowing = 2,
    ExpressionPreceding = 3,
    UnboundedPreceding = 4
}
