/*
 * Lists the master key changes: regenerate, add or drop encryption; zero is Invalid.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.TSQL.Base;

internal enum AlterMasterKeyType
{
    Invalid = 0,
    AddEncryption = 1,
    DropEncryption = 2,
    Regenerate = 3
}
