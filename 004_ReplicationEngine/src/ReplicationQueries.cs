/*
 * Holds two private helpers for a table comparison. The first builds a row query string from
 * resource fragments, column expressions, an optional filter and an ordering over sortable
 * columns. The second runs a DataReaderDiff between a source reader and a target reader. While the
 * diff runs, statistics go to the ChangeWriter on a progress timer, then once more at the end, and
 * diff messages and warnings are logged through the executor.
 */
using System.Diagnostics;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Meta;
using Meta.Interfaces;
using MetaAdapter.Base.Model;
using MetaAdapter.Base.Readers;
using ReplicationEngine.Diff;
using Util;
using Util.Extensions;

public static class ReplicationQueries
{
    /// <summary>
    /// selectedColumns is paired by position with the types at keyOffsets. For example, keyOffsets
    /// [2] with selectedColumns ["Id"] types Id as columnTypes[2], so selectedColumns must not be
    /// longer than keyOffsets. If no key column is sortable, every sortable column is used for
    /// ordering. If none is sortable, the query gets no order clause.
    /// </summary>
    private static string BuildSelectQuery(QualifiedName table, string[] selectedColumns, string[] columnNames, ColumnDataType[] columnTypes, int[] keyOffsets, string filter, IDatabase database, bool isSorted, bool filterSelected)
    {
        ColumnDataType[] keyTypes = keyOffsets.Select(offset => columnTypes[offset]).ToArray();
        string columnList = string.Join(ResourceStrings.GetString(-1948807396), columnNames.Select((column, index) => FormatKeyColumn(column, index)));
        string query = ResourceStrings.GetString(-1948843555) + columnList + ResourceStrings.GetString(-1948843565) + database.Expanded(table);
        if (filter.HasContent())
        {
            query = query + ResourceStrings.GetString(-1948792741) + filter;
        }

        string[] orderColumns = FilterSortableColumns(selectedColumns, keyTypes);
        if (orderColumns.Length == 0)
        {
            orderColumns = FilterSortableColumns(columnNames, columnTypes);
        }

        if (orderColumns.Length != 0)
        {
            query = query + ResourceStrings.GetString(-1948843584) + string.Join(ResourceStrings.GetString(-1948807396), orderColumns);
        }

        return query;

        string FormatKeyColumn(string column, int index)
        {
            // Columns outside the selection are replaced by a fixed expression, so the column
            // count and positions stay unchanged.
            if (filterSelected && !selectedColumns.Contains(column))
            {
                return ResourceStrings.GetString(-1948780667);
            }

            return database.SqlExpressionColumnStringContent(column, columnTypes[index], false, false);
        }

        string[] FilterSortableColumns(string[] columns, ColumnDataType[] types)
        {
            // Select and Where both use the original index, so each expression is kept or dropped
            // by its own column's type.
            return columns
                .Select((column, index) => database.SqlExpressionColumnStringContent(column, types[index], false, isSorted))
                .Where((column, index) => database.IsColumnTypeSortable(types[index].ColumnType))
                .ToArray();
        }
    }

    /// <summary>
    /// Compares one slice of a table. Source and target rows are read with the same column list,
    /// each filtered by the slice's condition (Label on the source, Alias on the target) and
    /// ordered by the comparison key, and the diff between them is written into the task's
    /// folder.
    /// </summary>
    public static async Task<ResultTuple> RunDiffAsync(WorkItemExecutor executor, ComparisonTask task, NameOptions options, ChangeWriter writer)
    {
        IDatabase sourceDatabase = executor.GetDatabaseFor(task.SourceTable);
        IDatabase targetDatabase = executor.CurrentDatabase;
        int[] keyOffsets = task.GetSourceColumnIndexes();
        string sourceQuery = BuildSelectQuery(task.SourceTable, task.SourceColumns, task.ColumnMappings.GetSourceColumnNames(),
            task.ColumnMappings.GetSourceDataTypes(sourceDatabase.Engine.Type), keyOffsets, task.Label, sourceDatabase, true, false);
        string targetQuery = BuildSelectQuery(task.TargetTable, task.TargetColumns, task.ColumnMappings.GetTargetColumnNames(),
            task.ColumnMappings.GetTargetDataTypes(targetDatabase.Engine.Type), keyOffsets, task.Alias, targetDatabase, true, false);

        using var sourceRows = await sourceDatabase.GetReaderAsync(sourceQuery, options.GetMaxLength(), null, executor.GetCancellationToken());
        using var targetRows = await targetDatabase.GetReaderAsync(targetQuery, options.GetMaxLength(), null, executor.GetCancellationToken());
        using var sourceReader = new TransformingReader(sourceRows, task.ColumnMappings, sourceDatabase, targetDatabase, executor.LogMessage);
        var targetTable = targetDatabase.FindTable(task.TargetTable);
        var targetColumns = task.ColumnMappings.GetTargetColumnNames().Select(name => targetTable.Columns.First(column => column.Name == name)).ToArray();
        using var targetReader = new TransformingReader(targetRows, targetColumns, targetDatabase);
        return await RunDiffCoreAsync(executor, task, sourceReader, targetReader, writer);
    }

    /// <summary>
    /// The comparison runs synchronously on the calling thread, and the only await is the timer
    /// disposal. Diff problems are logged rather than thrown, so the result is always Success. An
    /// exception from Compare propagates and skips the final statistics update.
    /// </summary>
    private static async Task<ResultTuple> RunDiffCoreAsync(WorkItemExecutor executor, ComparisonTask task, TransformingReader sourceReader, TransformingReader targetReader, ChangeWriter writer)
    {
        Stopwatch stopwatch = Stopwatch.StartNew();
        RecordStatistics stats = task.Runner;
        stats.WorkItemId = executor.GetWorkItemNumber();
        await using Timer timer = MetadataLoader.CreateProgressTimer(state => UpdateStats());

        ColumnType[] sourceTypes = task.ColumnMappings.GetSourceTypes();
        ColumnType[] targetTypes = task.ColumnMappings.GetTargetTypes();
        int[] keyOffsets = task.GetSourceColumnIndexes();
        DiffTableMetadata metadata = new DiffTableMetadata
        {
            TableName = (QualifiedNameModel)task.SourceTable,
            ColumnNames = task.ColumnMappings.GetSourceColumnNames(),
            SourceColumnTypes = sourceTypes,
            TargetColumnTypes = targetTypes,
            KeyOffsets = keyOffsets,
            Stats = stats,
            ComparisonOptions = task.ComparisonOptions
        };

        using DataReaderDiff diff = new DataReaderDiff(task.Filter, metadata, true, null, default(DiffMode?));
        diff.Compare(sourceReader, targetReader, executor.GetCancellationToken());
        diff.GetMessages().ForEach(message => executor.LogFailure(message, null));
        diff.GetWarnings().ForEach(message => executor.LogMessage(message, null));
        // DisposeAsync completes only after running callbacks finish, so no timer report can
        // follow the final figures below.
        await timer.DisposeAsync();
        UpdateStats();
        return ResultTuple.Success;

        void UpdateStats()
        {
            stats.BytesProcessed = sourceReader.BytesRead;
            stats.TimeTotalMs = stopwatch.ElapsedMilliseconds;
            // The report is not awaited, so a failure in ReportStatisticsAsync does not stop the
            // diff.
            writer.WriteSummaryAsync(stats).RunAndForget();
        }
    }
}
