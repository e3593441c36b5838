/*
 * Lists the message type validation choices; None is a real choice, and Invalid is zero.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.TSQL.Base;

internal enum AlterMessageTypeValidationType
{
    Invalid = 0,
    Empty = 1,
    None = 2,
    ValidXml = 3,
    WellFormedXml = 4
}
