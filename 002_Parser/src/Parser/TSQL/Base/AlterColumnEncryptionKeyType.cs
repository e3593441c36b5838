/*
 * Says whether a column encryption key value is added or dropped; zero is Invalid.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.TSQL.Base;

internal enum AlterColumnEncryptionKeyType
{
    Invalid = 0,
    AddValue = 1,
    DropValue = 2
}
