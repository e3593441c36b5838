/*
 * Turns replication tables into queued data-comparison work items and waits for them.
 * RunComparisonAsync prepares the working folder and the databases first. It then visits tables
 * largest first, builds key-range filters for source and target with PartitionedWhereBuilder,
 * pairs them by index and passes one WorkItemState per pair to hooks.OnExportItem. All ranges of a
 * table start from one RecordStatistics template built by GetTableWorkItem, and DrainAsync is
 * awaited only after every table is queued.
 */
using System;
using System.Linq;
using System.Threading.Tasks;
using Meta;
using Meta.Interfaces;
using Meta.Loader;
using ReplicationEngine.Options;
using ReplicationEngine.WorkItems;
using Util;
using Util.Extensions;
using Util.Helpers;

public static class ReplicationJobs
{
    public static async Task<ResultTuple> RunComparisonAsync(ReplicationProject source, ReplicationTable[] tables, ExportOptions hooks, bool keepExistingFiles, DataComparisonOptions options)
    {
        hooks.Source.SetTotalCount(tables.Length);

        var databases = source.GetDatabases();
        var targetDb = source.GetTargetDatabase();
        var tempDirectory = source.GetTempProjectFile();
        var pipeline = source.GetOptions();

        // A null options argument falls back to the project's options, but pipeline is still read
        // directly for parallelism, retention and preserve-data.
        options ??= pipeline;

        await PrepareTemporaryDirectory(tempDirectory, keepExistingFiles);
        await PrepareDatabases(databases, targetDb);

        // Sorts by stored bytes, then by records, both descending.
        var initialWork = tables.OrderByDescending(a => a.GetTableSettings().Bytes).ThenByDescending(a => a.GetTableSettings().Records);
        foreach (var sourceLog in initialWork)
        {
            try
            {
                // Picks the source database whose alias matches the table's source name; with no
                // match First throws, and the catch below skips the table.
                var sourceTableLoaded = new PartitionedWhereBuilder(databases.First(a => a.Name.DatabaseAlias == sourceLog.GetSourceName().DatabaseAlias), sourceLog, sourceLog.SourceWhereResolved, sourceLog.GetTableSettings()?.Bytes, pipeline.GetParallelism(), pipeline.GetRetentionDays(), hooks.InfoLogger);
                var tableLoaded = new PartitionedWhereBuilder(targetDb, sourceLog, sourceLog.TargetWhereResolved, sourceLog.GetTableSettings()?.Bytes, pipeline.GetParallelism(), pipeline.GetRetentionDays(), hooks.InfoLogger);

                var sourcePkColumns = sourceTableLoaded.GetPartitionFilters(true, null);
                var targetPkColumns = new[] { sourceLog.TargetWhereResolved };
                // The target is split only when the source yields several ranges, and it is given
                // the table name that FindTableFor returns for the source side.
                if (sourcePkColumns.Length > 1)
                {
                    string loaded = null;
                    sourceTableLoaded.FindTableFor(true, ref loaded);
                    targetPkColumns = tableLoaded.GetPartitionFilters(false, loaded);
                }

                // Ranges are paired by index, so a count mismatch drops both sides to one unsplit
                // filter.
                if (sourcePkColumns.Length != targetPkColumns.Length)
                {
                    sourcePkColumns = new[] { sourceLog.SourceWhereResolved };
                    targetPkColumns = new[] { sourceLog.TargetWhereResolved };
                }

                var columnMap = new LoaderColumnMappingSet(sourceLog.GetColumnsByTargetPolicy(), sourceLog.GetColumnsByLob());

                // A table with a breakdown and a slice column compares only that column; any other
                // table compares all its external column names.
                var allSourceColumns = sourceLog.IsSlicedIngest() && sourceLog.SliceColumn.HasContent()
                    ? new[] { sourceLog.SliceColumn }
                    : sourceLog.GetSelectedColumnNames().ToArray();

                // Unmapped columns are dropped and logged; if none remain, all mapped source
                // columns are used.
                var sourceColumns = allSourceColumns.Where(columnMap.ContainsSource).ToArray();
                if (sourceColumns.Length < allSourceColumns.Length)
                {
                    hooks.InfoLogger(sourceLog.GetRunId(), $"Ignoring non-mapped columns: ({String.Join(", ", allSourceColumns.Except(sourceColumns))})");
                }

                if (sourceColumns.Length == 0)
                {
                    sourceColumns = columnMap.GetSourceColumnNames();
                }

                var tableWorkItem = GetTableWorkItem(sourceLog, sourcePkColumns.Length);

                // A split table numbers its ranges from 1 and a single range gets 0, so three
                // ranges give slices 1, 2, 3.
                var slices = sourcePkColumns.Length > 1 ? 1 : 0;
                for (var i = 0; i < sourcePkColumns.Length; i++)
                {
                    var sourcePk = sourcePkColumns[i];
                    var targetPk = targetPkColumns[i];

                    var slicedWorkItem = tableWorkItem.Clone();
                    slicedWorkItem.Slice = slices++;
                    var workModel = new ComparisonTask
                    {
                        SourceTable = sourceLog.GetSourceName(),
                        TargetTable = sourceLog.GetTargetName(),
                        Label = sourcePk,
                        Alias = targetPk,
                        ColumnMappings = columnMap,
                        ComparisonOptions = options,
                        Filter = tempDirectory,
                        SourceColumns = sourceColumns,
                        TargetColumns = sourceColumns.Select(columnMap.GetTargetNameOf).ToArray(),
                        Runner = slicedWorkItem
                    };
                    workModel.SetIsEnabled(pipeline.GetPreserveData());

                    var workItem = new WorkItemState();
                    workItem.SetWorkItemType(WorkItemType.CompareData);
                    workItem.SetTargetPartition(slicedWorkItem.IdJobGroup);
                    workItem.SetSourceSlice(slicedWorkItem.IdRunTable);
                    workItem.SetCompareData(workModel);
                    hooks.OnExportItem(workItem);
                }
            }
            catch (Exception e)
            {
                // An error in one table is logged under its run table id, and the loop goes on to
                // the next table.
                hooks.ErrorLogger(sourceLog.GetRunId(), "Unable to deploy DataComparer table worker", e);
            }
        }

        // Returns Success even when tables were skipped above.
        await hooks.DrainAsync();
        return ResultTuple.Success;
    }

    /// <summary>
    /// Creates the folder if needed and empties it unless existing files are kept.
    /// </summary>
    static async Task PrepareTemporaryDirectory(string directory, bool keepExisting)
    {
        FileHelper.DirectoryTryCreate(directory);
        if (!keepExisting)
        {
            await FileHelper.DirectoryTryClear(directory);
        }
    }

    static async Task PrepareDatabases(IDatabase[] databases, IDatabase target)
    {
        foreach (var database in databases)
        {
            await CheckPostgresVersionAsync(database);
        }

        await CheckPostgresVersionAsync(target);
    }

    /// <summary>
    /// Every table gets a random job group id, and its run record count, with null taken as 0, is
    /// divided by the range count: 1000 records over 4 ranges give 250 per item.
    /// </summary>
    static RecordStatistics GetTableWorkItem(ReplicationTable log, int slices)
    {
        var tableWorkItem = new RecordStatistics
        {
            IdRunTable = log.GetRunId(),
            IdJobGroup = Random.Shared.Next(),
            SourceTableName = log.GetSourceName(),
            BytesPerRecord = log.GetTableSettings().BytesPerRecord,
            RecordsTotal = (log.GetTableSettings().RecordsRun ?? 0) / slices,
            Slices = slices
        };
        tableWorkItem.RecordsGroup = tableWorkItem.RecordsTotal;
        return tableWorkItem;
    }

    /// <summary>
    /// Acts only on PostgreSQL 12 or later: if max_parallel_workers_per_gather reads as null or
    /// below 1, it is set to 2, and a plain SET in PostgreSQL lasts only for the current session.
    /// </summary>
    internal static async Task CheckPostgresVersionAsync(IDatabase database)
    {
        if (database.Engine.Type.IsPostgresEngine() && database.MajorVersion >= 12)
        {
            var (result, obj) = await database.ExecuteScalarSafeAsync("SELECT CURRENT_SETTING('max_parallel_workers_per_gather')::INT", timeout: 30);
            var maxWorkers = obj.ToNullableInteger();

            if (maxWorkers is null or < 1)
            {
                _ = await database.ExecuteSqlSafeAsync("SET max_parallel_workers_per_gather = 2;", timeout: 30);
            }
        }
    }
}
