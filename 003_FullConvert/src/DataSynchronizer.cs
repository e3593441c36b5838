/*
 * The SynchronizeData work item of a worker (DataContext). The table's slice is
 * compared first (DataComparer: the differences go to the diff files the replication review
 * reads), then applied to the target as the command filter allows: the deleted rows and the
 * changed columns through the engine's batch writer (004's BatchSqlWriter, which matches rows on
 * the key columns), the added rows through the engine's Loader with the table's load mode. The
 * counts go to the slice's TableStats, which the run keeps under the item's number. Written after
 * the engine's synchronization in 004 (ReplicationRunner.RunAsync), which applies the same files.
 */
#nullable disable

using System;
using System.Linq;
using System.Threading.Tasks;

using Meta;
using Meta.Interfaces;

using MetaAdapter.Base.Readers;

using ReplicationEngine.Diff;

using Util;

public static class DataSynchronizer
{
    public static async Task<ResultTuple> SynchronizeDataAsync(DataContext context, TableLoadOptions table, ExecutionOptions options, IReportWriter reporter)
    {
        IDatabase source = context.GetSourceDatabase(table.SourceName?.DatabaseAlias);
        IDatabase target = context.TargetDatabase;
        TableStats stats = table.Policy;
        stats.WorkItemId = context.CurrentItem.GetAttempt();
        stats.SourceTableName = table.SourceName;
        int[] keyIndexes = table.GetMatchedMappingIndexes().ToArray();
        int[] valueIndexes = table.GetUnmatchedMappingIndexes().ToArray();
        CommandFilters.CommandFilterType filter = table.GetCommandFilter();

        RecordStatistics compared = await DataComparer.WriteDiffAsync(context, table.SourceName, table.TargetName, table.ColumnMappings,
            table.SelectedColumns, null, null, table.ComparisonOptions, table.DiffPath, stats.Slice);
        stats.EqualRecords = compared.EqualRecords;
        stats.RecordsTotal = compared.AddedRecords + compared.ChangedRecords + compared.DeletedRecords;

        bool failed = false;
        if (filter is CommandFilters.CommandFilterType.Delete or CommandFilters.CommandFilterType.All)
        {
            using var deleted = new DiffDataReader(table.DiffPath, table.SourceName, stats.Slice, DiffMode.Deleted);
            BatchSqlWriter writer = NewWriter();
            while (deleted.Read() && !context.GetCancellationToken().IsCancellationRequested)
            {
                writer.AddSimpleRow(deleted.GetBuffer().OtherValues);
            }

            writer.Complete();
            stats.DeletedRecords = writer.GetRowCount();
            failed |= writer.GetFailed();
        }

        if (filter is CommandFilters.CommandFilterType.Insert or CommandFilters.CommandFilterType.All)
        {
            using var added = new DiffDataReader(table.DiffPath, table.SourceName, stats.Slice, DiffMode.Added);
            if (added.HasRows())
            {
                using var reader = new TransformingReader(added, table.ColumnMappings, source, target, (name, message) => context.ReportWarning($"{name}: {message}"))
                {
                    IsTrial = table.GetUseBulkCopy()
                };
                await using var loader = new ReplicationEngine.Loader(target, table.TargetName, table.ColumnMappings, MetadataLoader.ToLoaderMode(table.LoadMode))
                {
                    ReportError = e => context.ReportError(e.Message, e.StackTrace),
                    LogSql = sql => context.LogStatement(sql, 0, stats.Slice),
                    Cancellation = context.GetCancellationToken()
                };
                failed |= ((ResultTuple)await loader.Execute(reader)).Failed;
                stats.AddedRecords = added.GetTotalRows();
            }
        }

        if (filter is CommandFilters.CommandFilterType.Update or CommandFilters.CommandFilterType.All)
        {
            using var changed = new DiffDataReader(table.DiffPath, table.SourceName, stats.Slice, DiffMode.Changed);
            BatchSqlWriter writer = NewWriter();
            RowSerializer row = changed.GetBuffer();
            var header = changed.GetSchema();
            while (changed.Read() && !context.GetCancellationToken().IsCancellationRequested)
            {
                // Without whole rows the file marks the changed columns; otherwise every value column is written.
                int[] columns = header.HasWholeRows() ? valueIndexes : valueIndexes.Where(i => row.GetColumnMask()[i]).ToArray();
                if (columns.Length != 0)
                {
                    writer.AddRow(columns, row.CurrentValues, header.HasTargetData() ? row.OtherValues : row.CurrentValues);
                }
            }

            writer.Complete();
            stats.ChangedRecords = writer.GetRowCount();
            failed |= writer.GetFailed();
        }

        stats.RecordsProcessed = stats.GetDifferencesTotal();
        stats.BytesProcessed = compared.BytesProcessed;
        await reporter.StopJob(stats);
        return failed ? ResultTuple.Failure($"Synchronizing {table.TargetName} failed; the errors are in the log.", nameof(SynchronizeDataAsync)) : ResultTuple.Success;

        BatchSqlWriter NewWriter()
        {
            var writer = new BatchSqlWriter(target, table.TargetName, table.ColumnMappings.GetTargetColumns(), keyIndexes);
            writer.SetDryRun(options.SkipValidation);
            writer.SetUseTransactions(!target.Engine.IsNonTransactionableEngine() && !options.SkipValidation);
            writer.SetCancellationToken(context.GetCancellationToken());
            writer.StatementCallback = sql => context.LogStatement(sql, 0, stats.Slice);
            writer.ErrorCallback = e => context.ReportError(e.Message, e.StackTrace);
            writer.MessageCallback = context.ReportWarning;
            return writer;
        }
    }
}
