/*
 * Says whether a search property list change adds or drops; zero is Invalid.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.TSQL.Base;

internal enum AlterSearchPropertyListType
{
    Invalid = 0,
    Add = 1,
    Drop = 2
}
