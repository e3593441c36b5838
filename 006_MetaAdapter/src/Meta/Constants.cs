/*
 * The constants that PostgresConnInfo, OracleEngine and SqliteEngine name: the
 * UTF-8 charset name, the prefix of a database in debugger text, SQL words, and the invariant date
 * formats of SQL literals.
 */
namespace Meta;

public static class Constants
{
    public const string Utf8 = "UTF8";
    public const string DbPrefix = "db:";

    public static class Sql
    {
        public const string NULL = "NULL";
        public const string CURRENT_TIMESTAMP_MYSQL = "CURRENT_TIMESTAMP()";
    }
}

public static class MetaBase
{
    public const string DateTimeFormatSec = "yyyy-MM-dd HH:mm:ss";
    public const string DateTimeFormatMs = "yyyy-MM-dd HH:mm:ss.fff";
}

/// <summary>The names that storage settings show their kind of server with in debugger text.</summary>
public static class MetaConstants
{
    public static class Server
    {
        public const string AzureDataLakeStorage = "abfss:";
        public const string GoogleCloudStorage = "gs:";
    }
}
