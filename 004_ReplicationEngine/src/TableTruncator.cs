/*
 * Empties one target table by trying a first statement and, if it fails, a second fallback
 * statement. The last statement tried is logged. A final failure is reported for the source table
 * and returned as a wrapped error.
 */
using ReplicationEngine;
using Util;

public static class TableTruncator {
    public static async System.Threading.Tasks.Task<ResultTuple> TruncateTableAsync(WorkItemExecutor connection, QualifiedNamePair2 table, NameOptions options, ChangeWriter reporter) {
        string targetName = connection.CurrentDatabase.Expanded(table.GetTarget());
        string sql = ResourceStrings.GetString(-1948843873) + targetName;
        ResultTuple result = options.GetAllowEmpty()
            ? ResultTuple.Success
            : await connection.CurrentDatabase.ExecuteSqlSafeAsync(sql, options.GetMaxLength());
        if (result.Failed) {
            // This is reached only after the first statement really ran and failed, because
            // AllowEmpty yields Success.
            sql = ResourceStrings.GetString(-1948792664) + targetName + ResourceStrings.GetString(-1948843899);
            result = await connection.CurrentDatabase.ExecuteSqlSafeAsync(sql, options.GetMaxLength());
        }
        // sql holds the fallback if it ran, so the log shows the last statement tried.
        connection.LogRecordCount(sql, 0, 0);
        if (result.Failed) {
            await reporter.WriteTableStatusAsync(new TableStatusRecord(table.GetSource(), TableCreationStatus.FailedTruncating));
            result = ResultTuple.Failure(
                $"{ResourceStrings.GetString(-1948843850)}{table.GetTarget()}{ResourceStrings.GetString(-1948840466)}{result.ErrorMessage}{ResourceStrings.GetString(-1948809089)}",
                ResourceStrings.GetString(-1948840926));
        }
        return result;
    }
}
