/*
 * Supplies a fixed list of names that the SQL Server parser treats as system views in the master
 * database. The list is hard-coded rather than read from a server, so it does not depend on what a
 * live server reports.
 */
namespace Parser.TSQL.SqlServer
{
  /// <summary>
  /// Provides the name of SqlServer system views which reside in the master database
  /// </summary>
  public static class SqlServerMasterSystemViewSchema
  {
    /// <summary>
    /// Returns a new array on every call, so callers can change it without affecting later calls.
    /// Names come back in the order written, and being internal, only this assembly can call it.
    /// </summary>
    internal static string[] GetSystemViewNames()
    {
      return new[]
            {
              "sp_databases",
              "syscurconfigs",
              "sysconfigures",
              "sysmessages",
              "syscharsets",
              "sysconfigures",
              "syscurconfigs",
              "sysdatabases",
              "sysdevices",
              "sysreferences",
              "sysaltfiles",
              "syslanguages",
              "sysprocesses",
              "syslockinfo",
              "syslocks",
              "syslogins",
              "sysremotelogins",
              "syscacheobjects",
              "sysperfinfo",
              "sysoledbusers",
              "sysopentapes",
              "sysservers",
              "sysusers",
              "sysbackupdevices", 
              "sysprocesses", 
              "sysmembers",
              "sysdevices",
              "sysremotelogins",
              "syscacheobjects",
              "sysdatabases",
              "sysconfigures",
              "syscurconfigs",
              "sysperfinfo", 
              "sysreferences"              
            };
    }
  }
}
