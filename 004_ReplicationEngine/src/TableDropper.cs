/*
 * Drops one target table and the columns mapped to it, then updates the reporter's table tracking.
 * A non-relational target drops a table file. A relational target first runs one statement per
 * unprocessed column, then drops the table and logs its DDL. Access connections are reopened after
 * a real drop. Success removes the table from the reporter, while failure reports FailedDropping
 * for the source and wraps the error.
 */
using Meta;
using ReplicationEngine;
using Util;

public static class TableDropper {
    public static async System.Threading.Tasks.Task<ResultTuple> DropTableAsync(WorkItemExecutor connection, TableMapping2 table, NameOptions options, ChangeWriter reporter) {
        ResultTuple result = ResultTuple.Success;
        string delimiter = connection.CurrentDatabase.Engine.StatementDelimiter;
        if (!connection.CurrentDatabase.IsRelational) {
            result = connection.CurrentDatabase.DropTableFile(table.GetTargetName());
        } else {
            EngineType engine = connection.CurrentDatabase.Engine.Type;
            foreach (QualifiedNamePair column in table.GetColumns()) {
                // A column whose left name the reporter already marks as processed gets no
                // statement.
                if (await reporter.ContainsTableAsync(column.GetLeft())) {
                    continue;
                }
                string tableName = connection.CurrentDatabase.Expanded(column.GetLeft());
                string columnName = connection.CurrentDatabase.Expanded(column.GetRight());
                // MySQL engines use a different middle fragment; both forms end with the engine's
                // statement delimiter.
                string sql = !engine.IsMySqlEngine()
                    ? $"{ResourceStrings.GetString(-1948840084)}{tableName}{ResourceStrings.GetString(-1948843373)}{columnName}{delimiter}"
                    : $"{ResourceStrings.GetString(-1948840084)}{tableName}{ResourceStrings.GetString(-1948843333)}{columnName}{delimiter}";
                if (!options.GetAllowEmpty()) {
                    result = await connection.CurrentDatabase.ExecuteSqlSafeAsync(sql, options.GetMaxLength());
                }
                // With AllowEmpty nothing runs and result stays Success, so every statement is
                // still logged.
                if (result.Ok) {
                    connection.LogRecordCount(sql, 0, 0);
                }
            }
            // This overwrites any column failure, so the outcome rests on the table drop alone.
            result = options.GetAllowEmpty()
                ? ResultTuple.Success
                : await connection.CurrentDatabase.TableDrop(table.GetTargetName(), options.GetMaxLength());
            string dropSql = connection.CurrentDatabase.TableDropDdl(table.GetTargetName());
            if (result.Ok) {
                connection.LogRecordCount(dropSql, 0, 0);
            } else {
                connection.LogInfo(dropSql, result.ErrorMessage);
            }
            // Reconnects only after a drop actually ran against Access.
            if (!options.GetAllowEmpty() && engine == EngineType.Access) {
                connection.CurrentDatabase.Disconnect();
                await connection.CurrentDatabase.TryConnectAsync();
            }
        }
        if (result.Ok) {
            await reporter.ResetTableAsync(table.GetTargetName());
        } else {
            await reporter.WriteTableStatusAsync(new TableStatusRecord(table.GetSourceName(), TableCreationStatus.FailedDropping));
            result = ResultTuple.Failure(
                $"{ResourceStrings.GetString(-1948843428)}{table.GetTargetName()}{ResourceStrings.GetString(-1948840466)}{result.ErrorMessage}",
                ResourceStrings.GetString(-1948840926));
        }
        return result;
    }
}
