/*
 * Adds listing of the databases on a server. A shared helper connects, runs the engine's listing
 * SQL, tries a fallback query when needed, returns sorted names and always disconnects.
 */
using System.Data;

using Util;
using Util.Extensions;

namespace Meta.Interfaces;

public partial interface IDatabaseList : IDatabase
{
  Task<string[]> GetDatabaseList();
  public string? DatabasesListSql => null;
  public string? DatabasesListColumnName => null;
  public string? DatabasesListFallbackSql => null;

  protected static async Task<string[]> GetDatabaseList(IDatabaseList dbList)
  {
    string? sql = dbList.DatabasesListSql;
    // An engine with no listing SQL fails here with ArgumentException before any connection is
    // opened.
    ArgumentException.ThrowIfNullOrWhiteSpace(sql, nameof(dbList));

    try
    {
      await dbList.ConnectAsync();
      string? column = dbList.DatabasesListColumnName;
      Result<IDataReader> reader = await dbList.ExecuteScriptReaderSafe(sql);
      string[] result = reader.IsSuccess ? ReadDatabaseNames(reader.Value, column) : [];

      // The fallback runs only when fallback SQL is set and the first query either failed or
      // produced no names.
      if ((reader.IsFailure || result.Length == 0) && dbList.DatabasesListFallbackSql.HasContent())
      {
        if (reader.IsFailure) reader.Exception.DebugLog();
        reader = await dbList.ExecuteScriptReaderSafe(dbList.DatabasesListFallbackSql);
        result = reader.IsSuccess ? ReadDatabaseNames(reader.Value, column) : [];
      }

      // Only the last attempt's failure counts; if no exception was stored,
      // InvalidOperationException is thrown.
      return reader.IsFailure ? throw reader.Exception ?? new InvalidOperationException() : result;
    }
    finally
    {
      // This runs on every path, so the connection opened above is closed.
      dbList.Disconnect();
    }
  }

  private static string[] ReadDatabaseNames(IDataReader reader, string? column)
  {
    List<string> names = [];
    using (reader)
    {
      while (reader.Read())
      {
        // With no column name the first column is read; blank names are skipped and the rest are
        // trimmed.
        string value = column == null ? reader[0].ToString()! : reader[column].ToString()!;
        if (value.HasContent()) names.Add(value.Trim());
      }
    }
    names.Sort();
    return [.. names];
  }

  /// <summary>
  /// Any failure to list counts as the database existing.
  /// </summary>
  public async Task<bool> DatabaseExists()
  {
    // ReSharper disable once RedundantSuppressNullableWarningExpression
    try { return (await GetDatabaseList()).AnyEqualsSimple(Info.Database!); }
    catch { return true; }
  }
}
