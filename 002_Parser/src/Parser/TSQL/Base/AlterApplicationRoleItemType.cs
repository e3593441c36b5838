/*
 * Lists the settings an application role change can carry; zero is Invalid.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.TSQL.Base;

internal enum AlterApplicationRoleItemType
{
    Invalid = 0,
    DefaultSchema = 1,
    Name = 2,
    Password = 3
}
