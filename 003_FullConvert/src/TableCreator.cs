/*
 * Prepares a target table before copying. Unless validation is skipped, it runs a statement built
 * from the expanded table name with retries. If that fails, it runs a second statement that wraps
 * the name. The last statement built is recorded on the worker, and a failure is reported and
 * returned with a message naming the table.
 */
using System.Threading.Tasks;

using ReplicationEngine;

public static class TableCreator {
    public static async Task<Util.ResultTuple> CreateTableAsync(DataContext itemThread, NameMapping meteTable, ExecutionOptions rule, IReportWriter reporter) {
        string sourceTableName = itemThread.TargetDatabase.Expanded(meteTable.GetSourceName());
        string sourceTableNameN = StringResources.GetString(-1029182566) + sourceTableName;
        // A skipped validation counts as success, so the second statement never runs in that case.
        var result = rule.SkipValidation
            ? Util.ResultTuple.Success
            : await itemThread.TargetDatabase.ExecuteSqlSafeAsync(sourceTableNameN, rule.MaxRetries);

        if (result.Failed) {
            sourceTableNameN = StringResources.GetString(-1029296800) + sourceTableName + StringResources.GetString(-1029182592);
            result = await itemThread.TargetDatabase.ExecuteSqlSafeAsync(sourceTableNameN, rule.MaxRetries);
        }

        itemThread.LogStatement(sourceTableNameN, 0, 0);
        if (result.Failed) {
            await reporter.OnTableCreated(new TableCreationInfo(meteTable.GetTargetName(), TableCreationStatus.FailedTruncating));
            result = Util.ResultTuple.Failure($"{StringResources.GetString(-1029182541)}{meteTable.GetSourceName()}{StringResources.GetString(-1029181845)}{result.ErrorMessage}{StringResources.GetString(-1029243285)}", StringResources.GetString(-1029181857));
        }

        return result;
    }
}
