/*
 * Lists the unary operators, with prefix and postfix factorial as two distinct members, plus Prior
 * and text search negation; zero is Invalid.
 */
namespace Parser.Omni;

public enum UnaryOperatorType
{
    Invalid = 0,
    Positive = 1,
    Negative = 2,
    BitwiseNot = 3,
    AbsoluteValue = 4,
    CubeRoot = 5,
    FactorialPrefix = 6,
    FactorialPostfix = 7,
    SquareRoot = 8,
    Prior = 9,
    TextSearchNegation = 10
}
