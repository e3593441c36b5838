/*
 * Lists the properties a database file spec item can set; unlike the other enums in this
 * namespace, this one is public.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.TSQL.Base;

public enum AlterDatabaseFileSpecItemType
{
    Invalid = 0,
    FileGrowth = 1,
    Filename = 2,
    MaxSize = 3,
    NewName = 4,
    Size = 5
}
