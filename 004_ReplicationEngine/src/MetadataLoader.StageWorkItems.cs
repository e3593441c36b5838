/*
 * Builds and queues the work items for several stages of a conversion run. Each public method
 * filters the loader's tables, raises the message dispatcher's progress maximum, and hands
 * WorkItemState objects to EnqueueSourceAndTargetWork, usually through the batch from
 * GetPendingBatch. It then awaits FinishPendingWorkAsync so that the queued batch is flushed
 * before the stage reports its result. The nested sealed classes hold captured state for delegates
 * and lambdas. PartitionContext does the heavier work: it derives per-slice TransferStatistics and
 * source filters, then queues either a remote-stream item or one or more table-load items.
 */
using Meta;
using Meta.Engines;
using Meta.Interfaces;
using Meta.Loader;
using Meta.Model;
using MetaAdapter.Base.BaseDatabases;
using MetaAdapter.Base.Import;
using ReplicationEngine;
using ReplicationEngine.Options;
using ReplicationEngine.WorkItems;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Util;
using Util.Extensions;
using Util.Helpers;
using Helper = Util.Helper;

public sealed partial class MetadataLoader
{
    /// <summary>
    /// Queues one DropMySqlTempIndex item for each table that is already created, has an
    /// incrementing selected column, and has an index matched against that column's name. The
    /// item's label is the engine's auto-increment index name for the target table.
    /// </summary>
    public async Task<ResultTuple> CreateMySqlTempIndexDropWorkItemsAsync()
    {
        try
        {
            var tables = GetTables()
                .Where(a => a.GetProgressCounters().GetStatus() == TableCreationStatus.Created && a.GetSelectedColumns().Any(b => b.GetIncrementing()));
            // This is an explicit cast, so a non-MySQL engine throws InvalidCastException here,
            // and the catch block below turns that into a failure result.
            var engine = (MySqlEngine)GetDatabase().Engine;
            var count = 0;
            foreach (var table in tables)
            {
                var holder = new StringHolder();
                // First cannot throw here, because the Where filter above only keeps tables with
                // at least one incrementing selected column; only the first such column is
                // checked.
                holder.Value = table.GetSelectedColumns().First(a => a.GetIncrementing()).GetColumnName();
                if (table.GetIndexes().Any(holder.MatchesIndex))
                {
                    var mapping = new TableMapping3();
                    mapping.SetSourceName(table.GetSourceName());
                    mapping.SetTargetName(table.GetTargetName());
                    mapping.SetLabel(engine.AutoIncrementIndexName(table.GetTargetName()));
                    var workItem = new WorkItemState();
                    workItem.SetWorkItemType(WorkItemType.DropMySqlTempIndex);
                    workItem.Connection = GetPendingBatch();
                    workItem.SetSourceSlice(table.GetRunId());
                    workItem.SetTempIndexDefinition(mapping);
                    EnqueueSourceAndTargetWork(workItem);
                    count++;
                }
            }
            // The maximum grows by the number of items actually queued, not by the number of
            // candidate tables, so tables without a matching index add nothing to progress.
            messageDispatcher.IncreaseMaximum(count);

            await FinishPendingWorkAsync();
            return ResultTuple.Success;
        }
        catch (Exception t)
        {
            // Any exception from filtering, casting or flushing becomes a failure result that
            // carries a resource message instead of propagating.
            return ResultTuple.Failure(t, ResourceStrings.GetString(-1948798073));
        }
    }

    /// <summary>
    /// Queues a ResetIdentityCounters item for each table passing the loaded-flag filter. Unlike
    /// the temp-index stage, this method has no catch block, so exceptions reach the caller.
    /// </summary>
    public async Task<ResultTuple> CreateResetIdentityCountersWorkItemsAsync()
    {
        var tables = GetTables().Where(DelegateCache.Instance.HasLoadedFlagColumnsItem).ToArray();
        // The maximum is raised for every filtered table, including tables that are only logged
        // and skipped below.
        messageDispatcher.IncreaseMaximum(tables.Length);
        foreach (var table in tables)
        {
            var columnName = GetSingleColumnName(table);
            // A null column name means the table gets an informational log entry naming its
            // target, and no work item is queued for it.
            if (columnName == null)
            {
                LogInfo(table.GetRunId(), $"{ResourceStrings.GetString(-1948798203)}{table.GetTargetName()}{ResourceStrings.GetString(-1948798397)}");
            }
            else
            {
                var mapping = new TableMapping(table.GetSourceName(), table.GetTargetName(), columnName);
                var workItem = new WorkItemState();
                workItem.SetWorkItemType(WorkItemType.ResetIdentityCounters);
                workItem.Connection = GetPendingBatch();
                workItem.SetSourceSlice(table.GetRunId());
                workItem.SetIdentityCounterReset(mapping);
                EnqueueSourceAndTargetWork(workItem);
            }
        }

        await FinishPendingWorkAsync();
        return ResultTuple.Success;
    }

    /// <summary>
    /// Drops foreign keys level by level along table dependencies. Each qualified name is handled
    /// at most once, and every level is flushed before the next one starts.
    /// </summary>
    public async Task<ResultTuple> CreateDropFkWorkItemsAsync()
    {
        var context = new FkContext();
        context.Planner = this;
        var tables = GetTables().Where(DelegateCache.Instance.IsRecreateMode).ToArray();
        // With no recreate tables, the method returns before the dispatcher maximum is touched.
        if (tables.IsEmpty())
            return ResultTuple.Success;

        messageDispatcher.IncreaseMaximum(tables.Length);
        context.foreignKeys = GetDatabase().FkInfos;
        // Unmatched keys are included only for the DestinationDataCopy application or a Snowflake
        // target engine.
        context.includeUnmatched = Helper.AppName == AppName.DestinationDataCopy || GetEngine().Type == EngineType.Snowflake;

        // Tables whose resolved name is null are dropped here, so they are never grouped or
        // processed.
        var resolved = tables
            .Select(context.ResolveTableName)
            .Where(a => a.Item2 != null)
            .ToArray();
        // Two tables that resolve to the same qualified name would otherwise queue duplicate
        // cascade and partition drops; the second is skipped by seen.Add.
        var seen = new HashSet<QualifiedName>();

        foreach (var group in GroupByDependencyLevel(resolved, context.foreignKeys))
        {
            // The inner break only leaves the current group, so this check stops the outer loop at
            // the next level boundary.
            if (GetCancellationToken().IsCancellationRequested)
                break;

            foreach (var (table, name) in group)
            {
                if (GetCancellationToken().IsCancellationRequested)
                    break;
                if (!seen.Add(name))
                    continue;

                context.DropTableCascade(table, name);
                context.DropPartitions(table, name);

                // Only single-worker engines flush after every table, with a 100 ms pause; other
                // engines flush once per group at the end of the level.
                if (!GetEngine().IsSingleWorkerMetaEngine())
                    continue;

                await FinishPendingWorkAsync();
                await Task.Delay(100);
            }

            await FinishPendingWorkAsync();

            if (GetEngine().Type == EngineType.Access)
                await Task.Delay(100);
        }

        // Access gets a final 5000 ms pause, which is skipped when cancellation has been
        // requested.
        if (GetEngine().Type == EngineType.Access && !GetCancellationToken().IsCancellationRequested)
            await Task.Delay(5000).ConfigureAwait(false);

        return ResultTuple.Success;
    }

    /// <summary>
    /// Queues remote streaming in two passes. Tables that nothing references go first with false;
    /// the rest follow in reversed dependency order with true.
    /// </summary>
    public async Task<ResultTuple> CreateStreamDataIntoRemoteStorageWorkItemsAsync()
    {
        // Databases that use file streaming skip this stage entirely and report success.
        if (GetDatabase().UsesFileStreaming)
            return ResultTuple.Success;

        // Only non-null, included tables whose progress counters report ready are kept, and only
        // their source names are used from here on.
        var tables = GetTables()
            .Where(a => a != null && a.IsSelected() && a.GetProgressCounters()?.IsTableReady() == true)
            .Select(DelegateCache.Instance.GetTableIdentityName)
            .ToArray();
        messageDispatcher.IncreaseMaximum(tables.Length);

        var unreferenced = tables.Where(IsUnreferenced).ToArray();

        // Reversing the dependency sort puts the tables in the opposite order from what
        // SortByDependencies returns.
        var sortedTables = Enumerable.Reverse(tables.Except(unreferenced).SortByDependencies(GetDependentTables, false)).ToArray();

        await ProcessDependenciesAsync(unreferenced, false);

        await ProcessDependenciesAsync(sortedTables, true);

        return ResultTuple.Success;
    }

    /// <summary>
    /// Captures a table so that each index can be paired with it as a tuple; both methods return
    /// the same pair.
    /// </summary>
    private sealed class PairingClosure
    {
        public ReplicationTable Table;

        internal (ReplicationTable, IndexDefinition) PairWithTable(IndexDefinition index) => (Table, index);

        internal (ReplicationTable, IndexDefinition) PairWithTableSecond(IndexDefinition index) => (Table, index);
    }

    private sealed class QualifiedNameMatcher
    {
        public ReplicationTable Table;

        /// <summary>
        /// Compares the tuple's qualified name with the captured table's source name.
        /// </summary>
        internal bool MatchesTable((QualifiedName, IEnumerable<string>) item) => item.Item1 == Table.GetSourceName();
    }

    private sealed class ColumnContext
    {
        public IDatabase Database;
        public IndexTableContext Context;

        /// <summary>
        /// Returns a new column spec with the name recased by the owner's database, using the
        /// case-sensitivity check and the identifier-casing option, and keeps the original sort
        /// direction.
        /// </summary>
        internal IndexDefinition.IndexColumnSpec ApplyDatabaseCasing(IndexDefinition.IndexColumnSpec column) =>
            new IndexDefinition.IndexColumnSpec(
                Context.Owner.GetDatabase().ApplyCasing(column.Name, Database.IsCaseSensitiveIdentifier(column.Name), Context.Owner.replicationOptions.GetCasingMode()),
                column.SortDirection
            );
    }

    private sealed class IndexMatcher
    {
        public ReplicationTable Table;
        public int IndexOrdinal;

        /// <summary>
        /// A match needs both an equal target name and the same index ordinal.
        /// </summary>
        internal bool MatchesTableIndex((ReplicationTable, int) item) =>
            item.Item1.GetTargetName() == Table.GetTargetName() && item.Item2 == IndexOrdinal;
    }

    private sealed class ForeignKeyBuildContext
    {
        public ReplicationTable Table;
        public ReplicationTable OtherTable;

        /// <summary>
        /// Looks the name up among the selected columns first, with case-sensitive string equality.
        /// If that fails, a numeric name is used as a position in the column mappings: "2" with
        /// three mappings returns mappings[2].
        /// </summary>
        internal ColumnDefinition FindColumn(string name)
        {
            var column = Table.GetSelectedColumns().FirstOrDefault(a => a.GetColumnName() == name);
            if (column == null)
            {
                // Null is returned when the name is not an integer or the integer is not below the
                // mapping count.
                if (!int.TryParse(name, out var index) || Table.GetColumnMappings().Count <= index)
                    return null;
                column = Table.GetColumnMappings()[index];
            }
            return column;
        }

        /// <summary>
        /// Same lookup as FindColumn, but against OtherTable's selected columns and column
        /// mappings.
        /// </summary>
        internal ColumnDefinition FindOtherColumn(string name)
        {
            var column = OtherTable.GetSelectedColumns().FirstOrDefault(a => a.GetColumnName() == name);
            if (column == null)
            {
                if (!int.TryParse(name, out var index) || OtherTable.GetColumnMappings().Count <= index)
                    return null;
                column = OtherTable.GetColumnMappings()[index];
            }
            return column;
        }
    }

    /// <summary>
    /// Holds one table's load settings: partitioning flags, column sets, key column names, load
    /// mode and the shared LoadBatch. These feed statistics building, filter generation and
    /// work-item queuing.
    /// </summary>
    private sealed class PartitionContext
    {
        public ReplicationTable Table;
        public bool IsPartitioned;
        public bool HasSlices;
        public Meta.Model.Table TableModel;
        public IDatabase Database;
        public IReadOnlyCollection<TableColumn> SourceColumns;
        public IReadOnlyCollection<TableColumn> TargetColumns;
        public string[] ColumnNames;
        public LoadMode Mode;
        public LoadBatch Context;

        /// <summary>
        /// Builds fresh statistics for the slice and passes them, with the caller's filter, to
        /// ReadSliceKeys.
        /// </summary>
        internal IEnumerable<string> GetSliceKeys(string where, int slice) => ReadSliceKeys(slice, BuildSliceParams(slice), where);

        /// <summary>
        /// Each call draws a new random IdJobGroup, so two calls for the same slice yield different
        /// job groups.
        /// </summary>
        internal TransferStatistics BuildSliceParams(int slice)
        {
            // The bitwise | binds tighter than ?:, so Partition is the slice number when the table
            // is partitioned or has slices, and 0 otherwise.
            var statistics = new TransferStatistics
            {
                IdRunTable = Table.GetRunId(),
                IdJobGroup = Random.Shared.Next(),
                Partition = IsPartitioned | HasSlices ? slice : 0,
                BytesPerRecord = Table.GetTableSettings().BytesPerRecord,
                RecordsTotal = Table.GetTableSettings().RecordsRun.GetValueOrDefault()
            };
            // For a partitioned table, the partition model's record count for the slice is
            // preferred. Without one, the total is split evenly, so 1000 records over 4 partitions
            // gives 250.
            if (IsPartitioned)
                statistics.RecordsTotal = TableModel?.Partitioning?.GetSize(slice).Records
                    ?? (long)MathSimple.Div((double)statistics.RecordsTotal, (double)Table.GetPartitionCount());
            // RecordsGroup copies the final total, after any per-partition adjustment.
            statistics.RecordsGroup = statistics.RecordsTotal;
            return statistics;
        }

        /// <summary>
        /// Produces the source filters for one slice by combining the caller's where, the table's
        /// resolved where, and, when partitioned, that partition's where.
        /// </summary>
        internal string[] ReadSliceKeys(int slice, TransferStatistics statistics, string where)
        {
            var combinedWhere = IsPartitioned
                ? Meta.Database.CombineWhere(Table.SourceWhereResolved, Table.GetPartitionWhereExpressions()[slice - 1])
                : Table.SourceWhereResolved;
            combinedWhere = Meta.Database.CombineWhere(where, combinedWhere);
            var builder = new PartitionedWhereBuilder(
                Database,
                Table,
                combinedWhere,
                statistics.BytesTotal,
                Context.Loader.replicationOptions.GetSlicePartitionMegabytes(),
                Context.Loader.replicationOptions.GetTimeoutSeconds(),
                Context.Loader.LogInfo
            );
            return builder.GetPartitionFilters(true, null);
        }

        /// <summary>
        /// Queues the load for one slice, either as a single remote-stream item, as one load per
        /// delimited file, or as a single table load.
        /// </summary>
        internal void QueueLoad(TransferStatistics statistics, string name, int slice)
        {
            var args = new LoadArgs { Name = name, Owner = statistics };
            // When the statistics cover more than one slice, the slice becomes 1-based, so slice 0
            // with Slices 3 becomes 1.
            slice = args.Owner.Slices > 1 ? slice + 1 : slice;
            args.Owner.Slice = slice;

            // Streaming is used only when load modes are not normalized and the target engine is
            // streamable or the database has ingestion.
            if (!Context.NormalizeLoadModes && (Context.Loader.GetEngine().IsStreamable || Context.Loader.GetDatabase().HasIngestion))
            {
                var targetNames = Context.Tables
                    .Where(a => a.GetTargetName() == Table.GetTargetName())
                    .Select(DelegateCache.Instance.GetTableIdentityName)
                    .OrderBy(DelegateCache.Instance.GetShortName)
                    .ToArray();
                // When fewer than two batch tables share this target, the index is 0. Otherwise it
                // is the 1-based position of the source name in the sorted names, and it becomes 0
                // if the name is not found, because IndexOf returns -1.
                var index = targetNames.Length < 2 ? 0 : Array.IndexOf(targetNames, Table.GetSourceName()) + 1;
                var connection = Context.Loader.GetDatabase().Info;
                var verified = false;
                // Without an importer for the engine type, the database's own connection info is
                // kept and verified stays false.
                if (IDataImporter.TryNewImporter(Context.Loader.GetEngineType(), out var importer))
                {
                    var pathInfix = Context.Loader.GetSourceDatabases().Any(DelegateCache.Instance.HasCharsetSetting)
                        ? ResourceStrings.GetString(-1948795353)
                        : ResourceStrings.GetString(-1948799177);
                    connection = importer.GetIntermediateConnInfo(Context.Loader.GetDatabase().Info, pathInfix);
                    // Verified is true only when the importer can ingest per slice and the table
                    // is external.
                    verified = importer.CanIngestPerSlice(Context.Loader.GetDatabase()) && Table.IsSlicedIngest();
                }

                var request = new LoadRequest2
                {
                    SourceName = Table.GetSourceName(),
                    TargetName = Table.GetTargetName(),
                    Notes = args.Name,
                    ColumnMappings = new LoaderColumnMappingSet(SourceColumns, TargetColumns),
                    ColumnNames = ColumnNames,
                    Options = args.Owner,
                    IsIncremental = Context.Loader.databaseOptions.IsIncremental,
                    WriterInfo = Context.Loader.BuildWriterInfo(Table),
                    Connection = connection,
                };
                request.SetPartitionIds(Context.Loader.GetCompareColumnIndexes(Table));
                request.SetEngineType(Context.Loader.GetEngineType());
                request.SetLastRunTime(Context.Loader.GetStartTime());
                request.SetStorageTemperature(Context.Loader.GetTemperature());
                request.SetRetryCount(index);
                // The sample rate is data-flow parallelism divided by parallelism; for example, 4
                // and 8 give 0.5.
                request.SetSampleRate((double)Context.Loader.replicationOptions.GetDataFlowParallelism() / (double)Context.Loader.replicationOptions.GetParallelism());
                request.SetParallel(Context.Loader.GetEngine().IsDataWarehouse);
                request.SetVerified(verified);

                var workItem = new WorkItemState();
                workItem.SetWorkItemType(WorkItemType.StreamDataIntoRemoteStorage);
                workItem.SetRemoteStreamInfo(request);
                workItem.SetSourceSlice(args.Owner.IdRunTable);
                workItem.SetTargetPartition(args.Owner.IdJobGroup);
                Context.Loader.EnqueueSourceAndTargetWork(workItem);
                // The streaming path queues exactly one item and skips the file and table-load
                // paths below.
                return;
            }

            if (Database.Engine.Type == EngineType.CSV)
            {
                // Each file matching the table's source name becomes its own load, and the file
                // count overwrites Slices; zero files queue nothing.
                var files = ((BaseFileDatabase)Database).Storage.FilesGetFilteredByExtensions(Table.GetSourceName()).ToArray();
                args.Owner.Slices = files.Length;
                foreach (var file in files)
                {
                    // With several files, each file gets the next slice number, so three files
                    // starting from slice 0 get slices 1, 2 and 3.
                    if (args.Owner.Slices > 1)
                        slice++;
                    var fileStatistics = ObjectExtensions.Clone(args.Owner);
                    fileStatistics.Slice = slice;
                    QueueTableLoad(file.WithDatabaseAlias(Database.Name.DatabaseAlias), fileStatistics, ref args);
                }
                return;
            }

            // All other engines queue a single load for the table's source name, using the owner
            // statistics.
            QueueTableLoad(Table.GetSourceName(), args.Owner, ref args);
        }

        /// <summary>
        /// Matches batch tables that share this table's target name.
        /// </summary>
        internal bool MatchesTable(ReplicationTable table) => table.GetTargetName() == Table.GetTargetName();

        /// <summary>
        /// Builds a LoadTableData item for one source. The statistics argument becomes the
        /// request's log, while the source slice and target partition come from args.Owner.
        /// </summary>
        internal void QueueTableLoad(QualifiedName source, TransferStatistics statistics, ref LoadArgs args)
        {
            var request = new LoadRequest
            {
                SourceTable = source,
                TargetTable = Table.GetTargetName(),
                TempTableName = args.Name,
                LoadBehavior = ToLoaderMode(Mode),
                ColumnMappings = new LoaderColumnMappingSet(SourceColumns, TargetColumns),
                KeyColumns = ColumnNames,
                Log = statistics,
                IsDryRun = Context.Loader.databaseOptions.IsIncremental,
                // The staging and error table fields are filled from the database's before-load
                // and after-load SQL for the target and its computed columns.
                StagingName = Context.Loader.GetDatabase().SqlToRunBeforeLoad(Table.GetTargetName(), Table.GetComputedColumns()),
                ErrorTableName = Context.Loader.GetDatabase().SqlToRunAfterLoad(Table.GetTargetName(), Table.GetComputedColumns()),
                WriterInfo = Context.Loader.BuildWriterInfo(Table),
            };
            request.SetIndexes(Context.Loader.GetCompareColumnIndexes(Table));
            request.SetCreatedAt(Context.Loader.GetStartTime());

            var workItem = new WorkItemState();
            workItem.SetWorkItemType(WorkItemType.LoadTableData);
            workItem.SetLoadTableInfo(request);
            workItem.SetSourceSlice(args.Owner.IdRunTable);
            workItem.SetTargetPartition(args.Owner.IdJobGroup);
            Context.Loader.EnqueueSourceAndTargetWork(workItem);
        }
    }

    private sealed partial class ComparisonContext
    {
        /// <summary>
        /// Carries the owning loader and the data-comparison options for the comparison helpers.
        /// </summary>
        public MetadataLoader Owner;
        public DataComparisonOptions Options;
    }
}
