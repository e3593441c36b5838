/*
 * Prefix operator on an expression; Invalid (0) is the default value.
 */
namespace Parser.Teradata
{
    /// <summary>Unary operator type: +, -, or PRIOR.</summary>
    internal enum UnaryOperatorType
    {
        Invalid,
        Positive,
        Negative,
        Prior
    }
}
