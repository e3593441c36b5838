/*
 * Lists the file target options of a server audit: path, size, file counts and disk reservation;
 * zero is Invalid.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.TSQL.Base;

internal enum AlterServerAuditFileOptionType
{
    Invalid = 0,
    FilePath = 1,
    MaxFiles = 2,
    MaxRolloverFiles = 3,
    MaxSize = 4,
    ReserveDiskSpace = 5
}
