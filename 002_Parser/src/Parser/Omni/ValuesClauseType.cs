/*
 * Lists the source forms of a VALUES clause; zero is Invalid, the default value.
 */
namespace Parser.Omni;

public enum ValuesClauseType
{
    Invalid = 0,
    ChainedExpression = 1,
    Function = 2,
    ValueList = 3,
    Variable = 4
}
