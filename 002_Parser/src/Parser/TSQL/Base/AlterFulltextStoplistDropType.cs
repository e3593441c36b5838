/*
 * Says what a stoplist drop removes: everything, all of a language, or one language.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.TSQL.Base;

internal enum AlterFulltextStoplistDropType
{
    Invalid = 0,
    All = 1,
    AllLanguage = 2,
    Language = 3
}
