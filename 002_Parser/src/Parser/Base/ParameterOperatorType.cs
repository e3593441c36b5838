/*
 * How a test parameter's value is compared: a range (BETWEEN) or a bound.
 */
namespace Parser.Base;

public enum ParameterOperatorType
{
    Between,
    LessThanEqual,
    GreaterThanEqual,
}
