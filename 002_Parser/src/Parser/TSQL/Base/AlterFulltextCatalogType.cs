/*
 * Lists the fulltext catalog changes: rebuild, reorganize or set as default; zero is Invalid.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.TSQL.Base;

internal enum AlterFulltextCatalogType
{
    Invalid = 0,
    AsDefault = 1,
    Rebuild = 2,
    Reorganize = 3
}
