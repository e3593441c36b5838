/*
 * The piece of SqlAzureDatabase that its Connect and FetchDatabaseInfo use and the other piece
 * does not hold: the retry counter and the two catalog queries. The first ends with "where" so
 * that FetchDatabaseInfo appends the name predicate; it returns owner, Size, crdate, cmptlevel and
 * a Versions text from which FetchDatabaseInfo cuts the collation. The second lists the database
 * files of the current database.
 */
namespace MetaAdapter.Dbs.SqlServerAzure;

public partial class SqlAzureDatabase
{
    /// <summary>
    /// Counts the retries after error 40613 (database not currently available); Connect resets it.
    /// </summary>
    int ConnectAttempts;

    const string VersionStandard = """
        select suser_sname(owner_sid) as owner,
            (select ltrim(str(sum(convert(dec(17, 2), size)) / 128, 10, 2)) + ' MB' from sys.database_files) as Size,
            convert(nvarchar(30), create_date, 120) as crdate,
            N'Copyright=' + convert(nvarchar(128), collation_name) + N',' as Versions,
            convert(tinyint, compatibility_level) as cmptlevel
        from sys.databases
        where
        """;

    const string VersionStandard2 = """
        select type_desc as TYPE, name as Name, physical_name as Filename,
            convert(nvarchar(20), growth) as GROWTH, convert(nvarchar(20), max_size) as MAXSIZE,
            case when is_percent_growth = 1 then N'%' else N'KB' end as computed
        from sys.database_files
        """;
}
