/*
 * Lists the role changes: add a member, drop a member, or set a new name; zero is Invalid.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.TSQL.Base;

internal enum AlterRoleType
{
    Invalid = 0,
    AddMember = 1,
    DropMember = 2,
    WithName = 3
}
