/*
 * Gives the shape of a windowing clause frame: a BETWEEN pair or a single bound; zero is Invalid.
 */
namespace Parser.Omni;

public enum WindowingClauseWindowType
{
    Invalid = 0,
    Between = 1,
    CurrentRow = 2,
    ExpressionPreceding = 3,
    UnboundedPreceding = 4
}
