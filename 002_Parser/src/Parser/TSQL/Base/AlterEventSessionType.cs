/*
 * Says whether an event session change alters its items or its state; zero is Invalid.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.TSQL.Base;

internal enum AlterEventSessionType
{
    Invalid = 0,
    Items = 1,
    State = 2
}
