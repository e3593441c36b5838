/*
 * Says whether an event session item adds or drops; zero is Invalid.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.TSQL.Base;

internal enum AlterEventAddDropType
{
    Invalid = 0,
    Add = 1,
    Drop = 2
}
