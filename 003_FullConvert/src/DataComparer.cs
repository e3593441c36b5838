/*
 * The CompareData work item of a worker (DataContext). Both tables are read in
 * the order of the comparison key, each side's values converted to the target's types
 * (TransformingReader), and this part's diff (DiffTableRunner) walks both in one merge pass:
 * rows only in the source are added, rows only in the target deleted, rows whose values differ
 * changed. The rows go to the diff files under the project's diff folder (read back by the review
 * screens through DiffDataReader, and by a synchronization that applies them), the counts to the
 * table's TableStats, which the run keeps under the item's number
 * (ReplicationRunner.UpdateWorkItemDetailedStats). A table is compared in one piece, so its rows
 * are written in key order straight to the files the reader opens (no sorted batches for a
 * CompareSanitize item to merge); the table's metadata file, which the diff writes itself only for
 * batches, is saved here.
 */
#nullable disable

using System.Data;
using System.IO;
using System.Linq;
using System.Threading.Tasks;

using Meta;
using Meta.Interfaces;
using Meta.Loader;

using MetaAdapter.Base.Model;
using MetaAdapter.Base.Readers;

using ReplicationEngine.Diff;
using ReplicationEngine.Options;

using Util;
using Util.Extensions;

public static class DataComparer
{
    public static async Task<ResultTuple> CompareDataAsync(DataContext context, ComparisonInfo comparison, IReportWriter reporter)
    {
        RecordStatistics statistics = await WriteDiffAsync(context, comparison.SourceName, comparison.TargetName, comparison.ColumnMappings,
            comparison.KeyColumns, comparison.SourceWhere, comparison.TargetWhere, comparison.Options, comparison.DiffPath, 0);

        TableStats stats = comparison.Stats;
        stats.WorkItemId = statistics.WorkItemId;
        stats.SourceTableName = comparison.SourceName;
        stats.EqualRecords = statistics.EqualRecords;
        stats.AddedRecords = statistics.AddedRecords;
        stats.ChangedRecords = statistics.ChangedRecords;
        stats.DeletedRecords = statistics.DeletedRecords;
        stats.FailedRecords = statistics.FailedRecords;
        stats.RecordsProcessed = stats.GetTotalRecords();
        stats.BytesProcessed = statistics.BytesProcessed;
        await reporter.StopJob(stats);
        return ResultTuple.Success;
    }

    /// <summary>Compares one table (or one slice of it) into the diff files and returns the counts.</summary>
    internal static async Task<RecordStatistics> WriteDiffAsync(DataContext context, QualifiedName sourceName, QualifiedName targetName,
        LoaderColumnMappingSet mapping, string[] keyColumns, string sourceWhere, string targetWhere, DataComparisonOptions options, string diffPath, int slice)
    {
        IDatabase source = context.GetSourceDatabase(sourceName?.DatabaseAlias);
        IDatabase target = context.TargetDatabase;
        string[] sourceNames = mapping.GetSourceColumnNames();
        string[] targetNames = mapping.GetTargetColumnNames();
        int[] keyOffsets = keyColumns.Select(key => System.Array.IndexOf(sourceNames, key)).ToArray();
        // The target's rows are read as they are: each target column maps onto itself.
        var targetMapping = new LoaderColumnMappingSet { Mappings = mapping.Mappings.Select(m => new LoaderColumnMapping(m.Target, m.Target)).ToArray() };

        string sourceSql = SortedSelect(source, sourceName, sourceNames, keyOffsets, sourceWhere);
        string targetSql = SortedSelect(target, targetName, targetNames, keyOffsets, targetWhere);
        context.LogStatement(sourceSql, 1, 0);
        context.LogStatement(targetSql, 0, 1);

        var statistics = new RecordStatistics { WorkItemId = context.CurrentItem.GetAttempt(), Slice = slice, SourceTableName = sourceName };
        var metadata = new DiffTableMetadata
        {
            TableName = (QualifiedNameModel)sourceName,
            ColumnNames = sourceNames,
            SourceColumnTypes = mapping.GetSourceTypes(),
            TargetColumnTypes = mapping.GetTargetTypes(),
            KeyOffsets = keyOffsets,
            Stats = statistics,
            ComparisonOptions = options
        };

        using (IDataReader sourceRows = await source.GetReaderAsync(sourceSql, cancellation: context.GetCancellationToken()))
        using (IDataReader targetRows = await target.GetReaderAsync(targetSql, cancellation: context.GetCancellationToken()))
        using (var sourceReader = new TransformingReader(sourceRows, mapping, source, target, (name, message) => context.ReportWarning($"{name}: {message}")))
        using (var targetReader = new TransformingReader(targetRows, targetMapping, target, target))
        using (var diff = new DiffTableRunner(diffPath, metadata, false))
        {
            File.WriteAllText(DiffFileWriter.GetBasePath(diffPath, sourceName, null) + ".md", metadata.ToJson());
            diff.Run(sourceReader, targetReader, context.GetCancellationToken());
            foreach (string message in diff.GetMessages())
            {
                context.ReportError(message, null);
            }

            foreach (string message in diff.GetWarnings())
            {
                context.ReportWarning(message);
            }

            statistics.BytesProcessed = sourceReader.BytesRead;
        }

        return statistics;
    }

    /// <summary>The columns of one side, ordered by the key columns (found by their position among the mapped columns).</summary>
    private static string SortedSelect(IDatabase database, QualifiedName table, string[] columns, int[] keyOffsets, string where) =>
        database.GetTableReaderSql(table, columns.Select(database.Expanded), where)
        + " ORDER BY " + string.Join(", ", keyOffsets.Select(offset => database.Expanded(columns[offset])));
}
