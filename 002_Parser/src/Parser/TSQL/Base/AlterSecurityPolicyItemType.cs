/*
 * Gives the action of a security policy item: add, alter or drop; zero is Invalid.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.TSQL.Base;

internal enum AlterSecurityPolicyItemType
{
    Invalid = 0,
    Add = 1,
    Alter = 2,
    Drop = 3
}
