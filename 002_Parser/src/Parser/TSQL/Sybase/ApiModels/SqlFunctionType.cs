/*
 * Mirrors the SqlServer SqlFunctionType as a separate type; TableValued is zero.
 */
namespace Parser.TSQL.Sybase.ApiModels
{
    public enum SqlFunctionType
    {
        TableValued = 0,
        ScalarValued = 1
    }
}
