/*
 * Lists the server audit items: log, file or URL targets, filters, options and rename; zero is
 * Invalid.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.TSQL.Base;

internal enum AlterServerAuditItemType
{
    Invalid = 0,
    ModifyName = 1,
    RemoveWhere = 2,
    ToApplicationLog = 3,
    ToFile = 4,
    ToSecurityLog = 5,
    ToUrl = 6,
    Where = 7,
    WithAuditOptions = 8
}
