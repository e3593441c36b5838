/*
 * Lists the unary sign operators: Invalid is 0, Positive is 1 and Negative is 2.
 */
namespace Parser.Db2
{
    internal enum UnaryOperatorType
    {
        Invalid,
        Positive,
        Negative
    }
}
