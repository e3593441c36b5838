/*
 * Says whether a server audit specification item adds or drops; zero is Invalid.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.TSQL.Base;

internal enum AlterServerAuditSpecificationItemType
{
    Invalid = 0,
    Add = 1,
    Drop = 2
}
