/*
 * Applies one slice of a table diff to the target table. It disables the request's key indexes,
 * then reads deleted, added and changed rows through three DiffDataReader instances. Deletes and
 * updates go to a BatchSqlWriter, and inserts go to a Loader over a TransformingReader, as the
 * filter type allows. The local functions share the captured status, clock and column index
 * arrays, which must be filled before either writer is built. A progress timer calls Finish
 * periodically, and Finish runs again on exit, so statistics are reported even after a failure.
 */
using System;
using System.Data;
using System.Diagnostics;
using System.Linq;
using System.Threading.Tasks;
using Meta.Interfaces;
using MetaAdapter.Base.Readers;
using ReplicationEngine;
using ReplicationEngine.Diff;
using Util;
using Util.Extensions;

public static class ReplicationRunner
{
    /// <summary>
    /// Selects which diff phases run. All runs deletes, inserts and updates in that order, while
    /// Invalid matches none of them, so nothing is written and the result is success.
    /// </summary>
    public enum CommandFilterType
    {
        Invalid,
        Insert,
        Update,
        Delete,
        All
    }

    public static async Task<ResultTuple> RunAsync(
        WorkItemExecutor host, TableLoadRequest request, NameOptions settings, ChangeWriter reporter)
    {
        var clock = Stopwatch.StartNew();
        IDatabase sourceDatabase = host.GetDatabaseFor(request.SourceName);
        IDatabase targetDatabase = host.CurrentDatabase;
        ResultTuple outcome;
        var status = request.Statistics;
        status.WorkItemId = host.GetWorkItemNumber();
        // These arrays are assigned only after the diff readers open, and CreateWriter and
        // ApplyChanges read them, so both write phases must run after that assignment.
        int[] deletedIndexes;
        int[] changedIndexes;

        void OnHeartbeat(object state) => Finish();

        void LogStatement(string message) => host.LogRecordCount(message, 0, status.Slice);

        // Math.Max keeps the added count from going backwards, and a null report counts as zero;
        // for example, a count of 500 followed by a report of 300 stays at 500.
        void ReportProgress(TransferStatistics progress) =>
            status.AddedRecords = Math.Max(status.AddedRecords, progress?.RecordsProcessed ?? 0L);

        // Shared by the heartbeat timer and the end of the run, it recomputes elapsed time and the
        // total change count, then sends the stats without awaiting the write.
        void Finish()
        {
            status.TimeTotalMs = clock.ElapsedMilliseconds;
            status.RecordsProcessed = status.GetTotalChanges();

            reporter.WriteSummaryAsync(status).RunAndForget();
        }

        async Task<ResultTuple> AddRecordsAsync(DiffDataReader diff)
        {
            if (!diff.HasRows())
                return ResultTuple.Success;

            using var reader = new TransformingReader(
                (IDataReader)diff,
                request.ColumnMappings,
                sourceDatabase,
                targetDatabase,
                host.LogMessage,
                null);

            reader.ShouldCountBytes = false; // manual byte counting instead
            // With truncate-first, only one record passes through the reader, just as the delete
            // and change loops stop after their first row.
            reader.RecordLimit = request.TruncateFirst ? 1 : null;

            // When GetAllowEmpty is set and the load mode doesn't log complete statements, no load
            // runs and the phase counts as success; outcome is the variable shared with RunAsync.
            if (settings.GetAllowEmpty() && !Loader.LogsCompleteStatements(request.LoadMode))
                outcome = ResultTuple.Success;
            else
                outcome = await LoadRowsAsync(reader);

            // Falls back to the diff's row total when the loader reported no progress, for example
            // when loading was skipped.
            if (status.AddedRecords <= 0) status.AddedRecords = diff.GetTotalRows();
            status.BytesProcessed += reader.BytesRead;

            return outcome;
        }

        async Task<ResultTuple> LoadRowsAsync(TransformingReader reader)
        {
            ResultTuple resultTuple;

            // Exceptions from Execute become a failure result instead of propagating, and the
            // loader is disposed asynchronously either way.
            await using (var loader = new Loader(host.CurrentDatabase, request.TargetName, request.ColumnMappings, request.LoadMode, null, null, settings.GetAllowEmpty()))
            {
                loader.ProgressCallback = ReportProgress;
                loader.ReportError = host.LogFailure;
                loader.TimeoutCommmand = settings.GetMaxLength();
                loader.SqlToRunBeforeLoad = request.SourceWhereClause;
                loader.SqlToRunAfterLoad = request.TargetWhereClause;
                loader.LogSql = LogStatement;
                loader.LogSqlError = s => host.LogInfo(s, null);
                loader.Cancellation = host.GetCancellationToken();

                try
                {
                    resultTuple = (ResultTuple)await loader.Execute(reader);
                }
                catch (Exception e)
                {
                    resultTuple = ResultTuple.Failure(e, ResourceStrings.GetString(-1948843051));
                }
            }

            return resultTuple;
        }

        BatchSqlWriter CreateWriter()
        {
            // Both the delete and update writers receive deletedIndexes, the selected column
            // indexes.
            var writer = new BatchSqlWriter(targetDatabase, request.TargetName, request.ColumnMappings.GetTargetColumns(), deletedIndexes, request.SkipIdentical);
            writer.SetTimeout(settings.GetMaxLength());
            writer.SetDryRun(settings.GetAllowEmpty());
            // Transactions are used only when the engine supports them, no dry run is set and
            // identical rows aren't being skipped.
            writer.SetUseTransactions(
                !Meta.EngineTypeExtensions.IsNonTransactionableEngine(targetDatabase.Engine)
                && !settings.GetAllowEmpty()
                && !request.SkipIdentical);
            writer.SetCancellationToken(host.GetCancellationToken());
            writer.StatementCallback = s => host.LogRecordCount(s, 0, 0);
            writer.ErrorCallback = host.LogFailure;
            writer.MessageCallback = s => host.LogMessage(s, (string)null);
            return writer;
        }

        ResultTuple ApplyDeletes(DiffDataReader diff)
        {
            if (!diff.HasRows())
                return ResultTuple.Success;

            var writer = CreateWriter();
            // Byte totals build on the count from earlier phases; status is refreshed per row so
            // heartbeat reports show live values, and again after Complete.
            var startBytes = status.BytesProcessed;
            var batch = diff.GetBuffer();

            // Cancellation stops reading, but Complete still runs for the rows already added.
            while (diff.Read() && !host.GetCancellationToken().IsCancellationRequested)
            {
                writer.AddSimpleRow(batch.OtherValues);
                status.DeletedRecords = writer.GetRowCount();
                status.BytesProcessed = startBytes + writer.GetBytesWritten();

                if (request.TruncateFirst)
                    break;
            }

            writer.Complete();
            status.DeletedRecords = writer.GetRowCount();
            status.BytesProcessed = startBytes + writer.GetBytesWritten();

            // Unlike ApplyChanges, an exception here isn't caught per row and reaches the outer
            // catch in RunAsync.
            return writer.GetFailed() ? ResultTuple.Fail : ResultTuple.Success;
        }

        ResultTuple ApplyChanges(DiffDataReader diff)
        {
            if (!diff.HasRows())
                return ResultTuple.Success;

            var failed = false;
            var writer = CreateWriter();
            var startBytes = status.BytesProcessed;
            var batch = diff.GetBuffer();
            var header = diff.GetSchema();
            var comparer = new RowComparer2(diff.GetMetadata());

            while (diff.Read() && !host.GetCancellationToken().IsCancellationRequested)
            {
                try
                {
                    int[] columns;
                    // Chooses the columns to write. Without whole rows, the column mask picks
                    // them, so changedIndexes {1,3,4} with only bit 3 set gives {3}. With target
                    // data, only columns whose values compare unequal remain. Otherwise every
                    // unselected column is written.
                    if (!header.HasWholeRows())
                        columns = changedIndexes.Where(i => batch.GetColumnMask()[i]).ToArray();
                    else if (header.HasTargetData())
                        columns = changedIndexes.Where(i => !comparer.CompareColumn(batch.CurrentValues[i], batch.OtherValues[i], i)).ToArray();
                    else
                        columns = changedIndexes;

                    // A row with no differing columns produces no statement.
                    if (columns.Length == 0)
                        continue;

                    // Without target data, the current values are passed as both value sets.
                    var otherValues = header.HasTargetData() ? batch.OtherValues : batch.CurrentValues;
                    writer.AddRow(columns, batch.CurrentValues, otherValues);
                    status.ChangedRecords = writer.GetRowCount();
                    status.BytesProcessed = startBytes + writer.GetBytesWritten();

                    if (request.TruncateFirst)
                        break;
                }
                catch (Exception e)
                {
                    // A failing row is logged and marks the phase failed, but later rows are still
                    // processed.
                    host.LogFailure(e);
                    failed = true;
                }
            }

            writer.Complete();
            status.ChangedRecords = writer.GetRowCount();
            status.BytesProcessed = startBytes + writer.GetBytesWritten();

            return !failed && !writer.GetFailed() ? ResultTuple.Success : ResultTuple.Fail;
        }

        try
        {
            try
            {
                try
                {
                    // disable indexes before the load
                    foreach (var index in request.KeyColumns)
                        await targetDatabase.DisableIndexAsync(request.TargetName, index);

                    // perform delete, insert and update
                    var comparisonKey = request.CustomComparisonKey;
                    using var deleted = new DiffDataReader(comparisonKey, request.SourceName, status.Slice, DiffMode.Deleted);
                    using var added = new DiffDataReader(comparisonKey, request.SourceName, status.Slice, DiffMode.Added);
                    using var changed = new DiffDataReader(comparisonKey, request.SourceName, status.Slice, DiffMode.Changed);

                    var hasError = false;
                    // The total sums all three diffs whatever the filter, so it can exceed the
                    // number of rows actually written.
                    status.RecordsTotal = deleted.GetTotalRows() + added.GetTotalRows() + changed.GetTotalRows();

                    // periodically update the stats in the background
                    await using var timer = MetadataLoader.CreateProgressTimer(OnHeartbeat);

                    targetDatabase.Expanded(request.TargetName);
                    deletedIndexes = request.GetSelectedColumnIndexes().ToArray();
                    changedIndexes = request.GetUnselectedColumnIndexes().ToArray();

                    // perform a delete
                    if (request.FilterType is CommandFilterType.Delete or CommandFilterType.All)
                    {
                        // Operation labels the current phase for heartbeat reports, and hasError
                        // keeps any failure without stopping later phases.
                        status.Operation = ResourceStrings.GetString(-1948843601);
                        hasError |= ApplyDeletes(deleted).Failed;
                    }

                    // perform an insert
                    if (request.FilterType is CommandFilterType.Insert or CommandFilterType.All)
                    {
                        status.Operation = ResourceStrings.GetString(-1948843687);
                        hasError |= (await AddRecordsAsync(added)).Failed;
                    }

                    // perform an update
                    if (request.FilterType is CommandFilterType.Update or CommandFilterType.All)
                    {
                        status.Operation = ResourceStrings.GetString(-1948843708);
                        hasError |= ApplyChanges(changed).Failed;
                    }

                    // Stops the heartbeat before the final statistics are written.
                    await timer.DisposeAsync();

                    // update the final stats
                    Finish();

                    // A failure in any phase yields one combined failure result, even though the
                    // other phases still ran.
                    return hasError
                        ? ResultTuple.Failure(ResourceStrings.GetString(-1948843658), ResourceStrings.GetString(-1948843051))
                        : ResultTuple.Success;
                }
                finally
                {
                    // re-enable each index again
                    foreach (var index in request.KeyColumns)
                        await targetDatabase.EnableIndexAsync(request.TargetName, index);
                }
            }
            catch (Exception e)
            {
                // Any exception, including one from disabling indexes or opening the diff readers,
                // becomes a failure result, and the inner finally still re-enables the indexes.
                return ResultTuple.Failure(e, ResourceStrings.GetString(-1948843051));
            }
        }
        finally
        {
            // Runs on every exit path, so the last statistics are reported after an exception as
            // well.
            Finish();
        }
    }
}
