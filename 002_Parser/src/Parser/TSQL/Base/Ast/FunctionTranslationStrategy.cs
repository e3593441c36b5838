/*
 * Function translation strategies. No Invalid member exists, so an unset value is Rename, which is
 * zero.
 */
namespace Parser.TSQL.Base.Ast
{
    internal enum FunctionTranslationStrategy
    {
        Rename = 0,
        Structural = 1,
        Custom = 2,
        UnsupportedFAB008 = 3
    }
}
