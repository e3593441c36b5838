/*
 * Runs a batch's alternative SQL statements in order on the current relational database until one
 * succeeds, retrying up to three more times when the error message matches the retryable marker.
 * Logging on the database's logger is suspended for the whole run, while the executor reports the
 * outcome: a record count for the last statement tried, then a message when every attempt failed
 * or when only a later alternative succeeded.
 */
using System;
using System.Threading.Tasks;
using Meta.Interfaces;
using Util;
using Util.Extensions;

/// <summary>
/// Executes a batch of alternative SQL statements on the current database.
/// </summary>
public static class BatchExecutor
{
    /// <summary>
    /// Runs the statements of the batch one after another until one of them succeeds.
    /// </summary>
    /// <param name="executor">The executor holding the current database and the log.</param>
    /// <param name="batch">The batch holding the statements to run.</param>
    /// <param name="options">Options controlling the execution.</param>
    /// <returns>The result of the last executed statement.</returns>
    public static async Task<ResultTuple> ExecuteBatchAsync(WorkItemExecutor executor, ForeignKeyDefinition2 batch, NameOptions options)
    {
        var result = ResultTuple.Success;
        var db = executor.CurrentDatabase;
        // Non-relational targets are skipped and reported as success.
        if (!db.IsRelational)
            return result;

        using (db.Logger.Suspend())
        {
            var successfulQuery = true;
            // Stays empty when the batch yields no statements; the result then remains Success and
            // no message is logged.
            var lastStatement = string.Empty;

            foreach (var statement in batch.GetIncludedColumns())
            {
                lastStatement = statement;

                // With allow-empty set, nothing is executed; the Success result ends the loop at
                // the first statement.
                if (options.GetAllowEmpty())
                {
                    result = ResultTuple.Success;
                }
                else
                {
                    result = await db.ExecuteSqlSafeAsync(statement, options.GetMaxLength());
                }

                if (result.Ok)
                    break;

                // A deadlock occurred while the SQL was running, so the operation is retried.
                if (IsRetryableError(result))
                {
                    for (var i = 0; i < 3; i += 1) // 3 retries, then move on
                    {
                        result = await db.ExecuteSqlSafeAsync(statement, options.GetMaxLength());

                        if (!IsRetryableError(result))
                            break;
                    }

                    // Leaves the loop even when the retries still fail, so later alternatives are
                    // not tried and successfulQuery stays true.
                    break;
                }

                // Reached only after a non-retryable failure; if a later alternative succeeds, the
                // fallback message below is logged.
                successfulQuery = false;
            }

            executor.LogRecordCount(lastStatement, 0, 0);

            if (result.Failed)
            {
                executor.LogMessage($"{ResourceStrings.GetString(-1948841194)}{ResourceStrings.GetString(-1948808330)}{batch.GetChildSchema().Name}{ResourceStrings.GetString(-1948841214)}{result.ErrorMessage}", null);
                result.IsWarning = true;
            }
            else if (result.Ok && !successfulQuery)
            {
                executor.LogMessage(ResourceStrings.GetString(-1948841184) + batch.GetChildSchema().Name + ResourceStrings.GetString(-1948841779), null);
            }

            return result;
        }
    }

    /// <summary>
    /// Tells whether the failed statement may be run again.
    /// </summary>
    internal static bool IsRetryableError(ResultTuple result)
    {
        return result.ErrorMessage.ContainsSimple(ResourceStrings.GetString(-1948841834));
    }
}
