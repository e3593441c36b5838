/*
 * Lists the login change forms: enable, disable, credential changes or a WITH option list; zero is
 * Invalid.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.TSQL.Base;

internal enum AlterLoginType
{
    Invalid = 0,
    AddCredential = 1,
    Disable = 2,
    DropCredential = 3,
    Enable = 4,
    WithSetOption = 5
}
