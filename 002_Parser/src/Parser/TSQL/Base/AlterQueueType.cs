/*
 * Says whether a queue change alters settings or runs an action; zero is Invalid.
 */
using System;
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.TSQL.Base;

internal enum AlterQueueType
{
    Invalid = 0,
    Action = 1,
    Settings = 2
}
