/*
 * Keyword casing as a separate type from the SqlServer copy; Lower is zero.
 */
namespace Parser.TSQL.Sybase.Intelli
{
    public enum KeywordsCase
    {
        Lower = 0,
        Upper = 1,
        Capitalize = 2
    }
}
