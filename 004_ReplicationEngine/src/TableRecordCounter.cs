/*
 * Reads one scalar from the target through a query built from the table's filter and target names,
 * adds one, and writes that number back with a second statement built from the same names. When
 * AllowEmpty is set, neither statement runs, but the second one is still logged.
 */
using Util;
using Util.Extensions;

public static class TableRecordCounter {
    public static async System.Threading.Tasks.Task<ResultTuple> CountRecordsAsync(WorkItemExecutor connection, TableMapping table, NameOptions options) {
        string filterName = connection.CurrentDatabase.Expanded(table.GetFilter());
        string targetName = connection.CurrentDatabase.Expanded(table.GetTargetName());
        string query = ResourceStrings.GetString(-1948840428) + filterName + ResourceStrings.GetString(-1948840442) + targetName;
        object value = options.GetAllowEmpty()
            ? null
            : await connection.CurrentDatabase.ExecuteScalarAsync(query, options.GetMaxLength());
        // A DB-null scalar gives 1; otherwise the result is the scalar plus one, so 41 gives 42.
        decimal next = value.IsDbNull() ? decimal.One : System.Convert.ToDecimal(value) + decimal.One;
        string sql = $"{ResourceStrings.GetString(-1948840084)}{targetName}{ResourceStrings.GetString(-1948840161)}{filterName}{ResourceStrings.GetString(-1948843242)}{next}";
        connection.LogRecordCount(sql, 0, 0);
        ResultTuple result = options.GetAllowEmpty()
            ? ResultTuple.Success
            : await connection.CurrentDatabase.ExecuteSqlSafeAsync(sql, options.GetMaxLength());
        if (result.Failed) {
            connection.LogMessage($"{ResourceStrings.GetString(-1948843261)}{targetName}{ResourceStrings.GetString(-1948779278)}{filterName}{ResourceStrings.GetString(-1948843824)}{result.ErrorMessage}", null);
        }
        // Returns Success even when the statement failed; a failure only reaches the log.
        return ResultTuple.Success;
    }
}
