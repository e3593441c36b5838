/*
 * Lists the external language changes: add, set or remove a platform; zero is Invalid.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.TSQL.Base;

internal enum AlterExternalLanguageType
{
    Invalid = 0,
    Add = 1,
    RemovePlatform = 2,
    Set = 3
}
