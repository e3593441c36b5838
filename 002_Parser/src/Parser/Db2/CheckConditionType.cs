/*
 * Tells whether a check constraint holds a plain expression or a functional dependency.
 */
namespace Parser.Db2;

internal enum CheckConditionType
{
    Invalid,
    Expression,
    FunctionalDependency
}
