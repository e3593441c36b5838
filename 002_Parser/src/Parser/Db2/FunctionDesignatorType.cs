/*
 * Whether a function is named by its specific name or by its standard name.
 */
namespace Parser.Db2;

internal enum FunctionDesignatorType
{
    Invalid,
    SpecificFunction,
    StandardFunction
}
