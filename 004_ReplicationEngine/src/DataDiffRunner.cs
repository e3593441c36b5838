/*
 * Merges a table's sorted difference files into one output. Each reader keeps at most one pending
 * row in a priority queue ordered by the row comparer; the smallest row is written and its reader
 * is refilled. Deleted mode merges old values and sets the deleted count, while other modes merge
 * new values and set the added count.
 */
using ReplicationEngine.Diff;
using Util;
using Util.Extensions;

public static class DataDiffRunner
{
    /// <summary>
    /// Merges the slice files that the comparison of a table wrote into its folder: the deleted
    /// rows into one sorted file and the added rows into another, counting both on the task's
    /// statistics, which then go to the writer.
    /// </summary>
    public static async Task<ResultTuple> RunDataDiffAsync(WorkItemExecutor executor, ComparisonTask task, NameOptions options, ChangeWriter writer)
    {
        var metadata = new DiffTableMetadata
        {
            TableName = (MetaAdapter.Base.Model.QualifiedNameModel)task.SourceTable,
            ColumnNames = task.ColumnMappings.GetSourceColumnNames(),
            SourceColumnTypes = task.ColumnMappings.GetSourceTypes(),
            TargetColumnTypes = task.ColumnMappings.GetTargetTypes(),
            KeyOffsets = task.GetSourceColumnIndexes(),
            Stats = task.Runner,
            ComparisonOptions = task.ComparisonOptions
        };
        var directory = new DirectoryInfo(task.Filter);
        var comparer = new RowComparer(metadata);
        var tableName = task.SourceTable.ToString();
        MergeDiffFiles(DiffMode.Deleted, directory, task.Filter, tableName, metadata, comparer, executor.GetCancellationToken());
        MergeDiffFiles(DiffMode.Added, directory, task.Filter, tableName, metadata, comparer, executor.GetCancellationToken());
        await writer.WriteSummaryAsync(task.Runner);
        return ResultTuple.Success;
    }

    private static void MergeDiffFiles(DiffMode mode, DirectoryInfo directory, string filter, string tableName, DiffTableMetadata metadata, RowComparer comparer, CancellationToken cancellationToken)
    {
        using var writer = new DataReaderDiff(filter, metadata, false, ResourceStrings.GetString(-1948843590), mode);

        string suffix = mode == DiffMode.Deleted ? ResourceStrings.GetString(-1948802176) : ResourceStrings.GetString(-1948802119);
        FileInfo[] files = directory.GetFiles(ResourceStrings.GetString(-1948810383) + suffix + ResourceStrings.GetString(-1948843551));
        // With no matching files, it returns before any statistics are touched.
        if (files.Length == 0)
        {
            return;
        }

        var readers = new List<DiffDataReader>();
        foreach (FileInfo file in files)
        {
            var reader = new DiffDataReader(Path.ChangeExtension(file.FullName, null), tableName, mode);
            readers.Add(reader);
        }

        var queue = new PriorityQueue<int, object[]>(readers.Count, comparer);
        for (int i = 0; i < readers.Count; i++)
        {
            if (readers[i].Read())
            {
                object[] row = mode == DiffMode.Deleted ? readers[i].GetBuffer().OtherValues : readers[i].GetBuffer().CurrentValues;
                queue.Enqueue(i, row);
            }
        }

        RecordStatistics stats = metadata.Stats;
        long count = 0L;
        // Example: reader 0 holds rows 1 and 4, and reader 1 holds rows 2 and 3. The queue starts
        // with 1 and 2; writing 1 refills 4, writing 2 refills 3, and the output is 1, 2, 3, 4.
        // Equal rows from different readers come out in no guaranteed order.
        while (queue.TryDequeue(out int index, out object[]? current))
        {
            // On cancellation it closes the readers, as the finished run does, and returns.
            // RecordsProcessed keeps the rows already written, but neither the added nor the
            // deleted count is set.
            if (cancellationToken.IsCancellationRequested)
            {
                readers.ForEachParallel(reader => reader.CloseSource(true));
                return;
            }

            writer.WriteRecord(current, mode);
            stats.RecordsProcessed++;
            count++;

            if (readers[index].Read())
            {
                object[] next = mode == DiffMode.Deleted ? readers[index].GetBuffer().OtherValues : readers[index].GetBuffer().CurrentValues;
                queue.Enqueue(index, next);
            }
        }

        readers.ForEachParallel(reader => reader.CloseSource(true));

        if (mode == DiffMode.Deleted)
        {
            stats.DeletedRecords = count;
            return;
        }

        stats.AddedRecords = count;
    }
}
