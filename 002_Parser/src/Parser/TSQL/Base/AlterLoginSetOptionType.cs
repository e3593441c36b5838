/*
 * Lists the options a login WITH list can set; Credential and NoCredential are separate members,
 * and zero is Invalid.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.TSQL.Base;

internal enum AlterLoginSetOptionType
{
    Invalid = 0,
    CheckExpiration = 1,
    CheckPolicy = 2,
    Credential = 3,
    DefaultDatabase = 4,
    DefaultLanguage = 5,
    Name = 6,
    NoCredential = 7,
    Password = 8
}
