/*
 * Lists the parts of a search property list add item; zero is Invalid.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.TSQL.Base;

internal enum AlterSearchPropertyListAddItemType
{
    Invalid = 0,
    Description = 1,
    IntId = 2,
    SetGuid = 3
}
