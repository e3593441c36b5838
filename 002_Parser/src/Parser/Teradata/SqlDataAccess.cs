/*
 * SQL data-access clause of CREATE FUNCTION; Invalid (0) is the default.
 */
namespace Parser.Teradata
{
    /// <summary>SQL data access type for CREATE FUNCTION.</summary>
    internal enum SqlDataAccess
    {
        Invalid,
        NoSql,
        ContainsSql,
        ReadsSqlData,
        ModifiesSqlData
    }
}
