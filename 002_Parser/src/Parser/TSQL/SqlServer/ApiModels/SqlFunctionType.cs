/*
 * SQL function kind. TableValued is 0, so it is the default.
 */
namespace Parser.TSQL.SqlServer.ApiModels
{
    public enum SqlFunctionType
    {
        TableValued = 0,
        ScalarValued = 1
    }
}
