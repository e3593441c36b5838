/*
 * Internal choice of what to abort after a wait: blockers, self or none; zero is Invalid.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.TSQL.Base;

internal enum AbortAfterWaitType
{
    Invalid = 0,
    Blockers = 1,
    None = 2,
    Self = 3
}
