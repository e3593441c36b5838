/*
 * Lists the kinds of database change: collate, file, modify name or set; zero is Invalid.
 */
using System.IO;
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.TSQL.Base;

internal enum AlterDatabaseType
{
    Invalid = 0,
    Collate = 1,
    File = 2,
    ModifyName = 3,
    Set = 4
}
