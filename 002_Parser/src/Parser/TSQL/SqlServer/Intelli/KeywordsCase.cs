/*
 * Keyword casing choices. An unset value is Lower, because Lower is zero.
 */
namespace Parser.TSQL.SqlServer.Intelli
{
    public enum KeywordsCase
    {
        Lower = 0,
        Upper = 1,
        Capitalize = 2
    }
}
