/*
 * Binary operators in expressions, covering arithmetic, modulo, exponentiation, concatenation,
 * comparison, and the logical AND and OR.
 */
namespace Parser.Db2;

internal enum OperatorType
{
    Invalid,
    Addition,
    And,
    Concatenation,
    Division,
    Equality,
    Exponentiation,
    GreaterThan,
    GreaterThanOrEqual,
    Inequality,
    LessThan,
    LessThanOrEqual,
    Modulo,
    Multiplication,
    Or,
    Subtraction
}
