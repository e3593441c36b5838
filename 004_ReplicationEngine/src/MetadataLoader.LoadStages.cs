/*
 * Runs several load stages of a replication job: stage start bookkeeping, reading target metadata,
 * creating target tables, preparing delta copies, copying data and setting up cut-off filters.
 * Most stages queue work items, tell messageDispatcher how many progress steps to expect, then
 * await FinishPendingWorkAsync before returning ResultTuple.Success. The table set from GetTables
 * is shared between stages: PrepareDeltaCopyAsync replaces it and ApplyCutOffFiltersAsync rewrites
 * each table's filters, so later stages see those changes. BeginStageAsync requires the
 * connectivity queue to be empty.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

using Meta;
using Meta.Extensions;
using Meta.FileStorage;
using Meta.Interfaces;

using MetaAdapter.Base.Import;

using ReplicationEngine;
using ReplicationEngine.WorkItems;
using ReplicationEngine.WorkItems.Metadata;

using Util;
using Util.Extensions;

public sealed partial class MetadataLoader {
    private async Task<ResultTuple> CreateTargetTablesAsync()
    {
        ForeignKeyContext context = new ForeignKeyContext();
        context.Owner = this;
        // When the engine cannot create tables, nothing is created, but table statuses are still
        // updated at the end.
        context.ShouldCreateTables = GetDatabase().Engine.CanCreateTables;
        context.CreatedTables = new List<(ReplicationTable, int)>();
        if (context.ShouldCreateTables)
        {
            ReplicationTable[] singleTables = GetTables().Where(DelegateCache.Instance.IsNotFailedDroppingItem).ToArray();
            ReplicationTable[] partitionedTables = GetTables().Where(DelegateCache.Instance.IsMultiRowTableItem).ToArray();
            // One step per unpartitioned table plus one per partition; for example, 3 single
            // tables and one table with 4 partitions give 7 expected steps.
            int total = singleTables.Length + partitionedTables.Sum(a => a.GetPartitionCount());
            messageDispatcher.AddExpectedSteps(total);
            foreach (ReplicationTable table in singleTables)
            {
                // Partition 0 marks an unpartitioned table, while partitioned tables use
                // partitions 1 through the count.
                await context.RegisterTableAsync(table, 0);
            }
            foreach (ReplicationTable table in partitionedTables)
            {
                for (int partition = 1; partition <= table.GetPartitionCount(); partition++)
                {
                    await context.RegisterTableAsync(table, partition);
                }
            }
            // All create requests must complete before the table names are requested back.
            await FinishPendingWorkAsync();
            // For this engine type only, waits five seconds (cancellable) before requesting names.
            if (GetEngine().Type == (EngineType)4)
            {
                await Task.Delay(5000, GetCancellationToken());
            }
            await context.RequestTableNames();
        }
        context.UpdateTableStatuses();
        return ResultTuple.Success;
    }

    private async Task<ResultTuple> PrepareDeltaCopyAsync()
    {
        List<ReplicationTable> list = new List<ReplicationTable>();
        ReplicationTable[] array = GetTables().Where(IsDeltaOnExisting).ToArray();
        // Tables that do not qualify for delta copy are kept unchanged.
        IEnumerable<ReplicationTable> otherTables = GetTables().Except(array);
        foreach (ReplicationTable table in array) {
            List<string> list2 = new List<string>();
            List<string> list3 = new List<string>();
            foreach (string text in table.GetSourceComparisonKey()) {
                ColumnDefinition column = table.FindColumnByName(text);
                // If any key column is not numeric, both lists are cleared, so the table gets no
                // preparation. A table with no key columns also ends with empty lists.
                if (!column.SourceColumn2.DataType.ColumnType.IsNumber()) {
                    list2.Clear();
                    list3.Clear();
                    break;
                }
                list2.Add(column.GetColumnName());
                list3.Add(column.GetDataType());
            }
            if (list2.Count > 0) {
                ReplicationRequest request = new ReplicationRequest();
                request.SetSourceTable(table.GetSourceName());
                request.SetTargetTable(table.GetTargetName());
                request.SetColumns(list2.ToArray());
                // list3 holds the key data types in the same order as the column names in list2.
                request.SetTableNames(list3.ToArray());
                request.SetFilter(table.TargetWhereResolved);
                ReplicationRequest request2 = request;
                WorkItemState workItem = new WorkItemState();
                workItem.SetWorkItemType(WorkItemType.DeltaCopyPreparation);
                workItem.Connection = GetPendingBatch();
                workItem.SetSourceSlice(table.GetRunId());
                workItem.SetDeltaCopyContext(request2);
                WorkItemState workItem2 = workItem;
                list.Add(table);
                EnqueueSourceAndTargetWork(workItem2);
            }
            else
            {
                LogInfo(table.GetRunId(), $"{ResourceStrings.GetString(-1948797986)}{table.GetSourceName()}{ResourceStrings.GetString(-1948797956)}");
            }
        }
        // Tables that qualified but had unusable keys are in neither otherTables nor list, so they
        // drop out of the table set.
        SetTables(otherTables.Union(list).ToArray());
        await FinishPendingWorkAsync();
        return ResultTuple.Success;
    }

    private async Task FlushConnectivityQueueAsync()
    {
        // Does nothing when the queue is empty and no work is pending.
        if (!(connectivityQueue.IsEmpty && pendingWorkCount == 0))
        {
            // The completion source is created before dispatching, and the method waits on it
            // after clearing the queue. It returns only once something completes flushCompletion.
            flushCompletion = new TaskCompletionSource();
            await dispatcher.ConnectivityOpened.Invoke(connectivityQueue.ToArray());
            connectivityQueue.Clear();
            await flushCompletion.Task;
        }
    }

    private async Task BeginStageAsync()
    {
        stopwatch.Restart();
        // A stage must start with nothing left in the connectivity queue.
        if (connectivityQueue.Count > 0)
        {
            throw new Exception(ResourceStrings.GetString(-1948798041));
        }
        switch (GetCurrentStage())
        {
            case ProgressStage.Connecting:
                // Entering the Connecting stage forgets previously created tables and staging
                // tables and runs importer cleanup, so a new run starts without leftovers.
                ImportPlanner.createdTables.Clear();
                ImportPlanner.createdStagingTables.Clear();
                await IDataImporter.CleanupAll(null);
                break;
        }
        await messageDispatcher.NotifyStageBeforeAsync(new ProgressStageHolder(GetCurrentStage()));
    }

    private async Task<ResultTuple> ReadTargetMetadataAsync()
    {
        // When target metadata is skipped, no read is queued and no progress step is added.
        if (replicationOptions.SkipsTargetMetadata())
        {
            return ResultTuple.Success;
        }
        SectionReference section = new SectionReference();
        section.SetIsFlagged(true);
        section.SetSection(MetadataSection.TargetBasic);
        SectionReference section2 = section;
        WorkItemState workItem = new WorkItemState();
        workItem.SetWorkItemType(WorkItemType.ReadMetadata);
        workItem.SetMetadataReadInfo(section2);
        WorkItemState workItem2 = workItem;
        EnqueueSourceAndTargetWork(workItem2);
        messageDispatcher.AddExpectedSteps(1);
        await FinishPendingWorkAsync();
        return ResultTuple.Success;
    }

    private async Task<ResultTuple> CopyDataAsync()
    {
        LoadBatch batch = new LoadBatch();
        batch.Loader = this;
        // Largest tables by byte size come first, with record count breaking ties.
        batch.Tables = GetTablesForTemperature()
            .Where(batch.IsEligibleForLoad)
            .OrderByDescending(a => a.GetTableSettings().Bytes)
            .ThenByDescending(DelegateCache.Instance.GetRowCountItem)
            .ToArray();
        // Progress is counted in columns, summed over all selected tables.
        batch.Progress = batch.Tables.Sum(GetColumnCount);
        messageDispatcher.AddExpectedSteps(batch.Progress);
        batch.NormalizeLoadModes = CanUseSingleInserts();
        // If any table is expected to already exist, tables are split by foreign-key dependencies.
        // The earlier group is exported first with the flag set, then the later group.
        if (batch.Tables.Any(IsExpectExisting))
        {
            (IEnumerable<ReplicationTable> laterTables, IEnumerable<ReplicationTable> earlierTables) = SplitTablesByDependencies(batch.Tables, GetDatabase().FkInfos);
            await batch.ExportTablesAsync(earlierTables, true);
            await batch.ExportTablesAsync(laterTables, false);
        }
        else
        {
            await batch.ExportTablesAsync(batch.Tables, false);
        }
        await FinishPendingWorkAsync();
        // Preparing tables depends on target metadata, so it is skipped when that metadata was not
        // read.
        if (!replicationOptions.SkipsTargetMetadata())
        {
            await batch.PrepareTablesAsync();
        }
        // After the copy, each table's load position is recorded and the temperature is reset to
        // Cold, the plain load.
        ReadOnlySpanExtensions.ForEach<ReplicationTable>(batch.Tables, CopyLoadPosition);
        SetTemperature(StorageTemperature.Cold);
        return ResultTuple.Success;
    }

    private async Task<ResultTuple> ApplyCutOffFiltersAsync()
    {
        SetTemperature(StorageTemperature.Hot);
        foreach (ReplicationTable table in GetTables())
        {
            // Every table first gets its effective filter reset to the current resolved filter and
            // its prepared filter cleared. Tables without both a source and a target therefore
            // keep no prepared filter.
            table.EffectiveSourceWhere = table.SourceWhereResolved;
            table.SourceFilterPrepared = null;
        }
        foreach (ReplicationTable table in GetTables().Where(HasSourceAndTarget))
        {
            IDatabase database = GetDatabaseForTable(table);
            table.SetStorageTemperature(StorageTemperature.Hot);
            string column = database.Expanded(table.CutOffColumnName);
            // Quotes are stripped. A parsable date becomes an engine-aware date literal; any other
            // value is wrapped on both sides in the same resource string.
            string value = table.CutOffHotValue.Trim('\'');
            value = DateTime.TryParse(value, out DateTime date)
                ? Meta.Helper.ToSqlDateTimeOracleAware(database.Engine.Type, date)
                : string.Concat(ResourceStrings.GetString(-1948808330), value, ResourceStrings.GetString(-1948808330));
            string condition = string.Concat(column, ResourceStrings.GetString(-1948798415), value);
            // The merged filter becomes the resolved filter used by later stages, while
            // EffectiveSourceWhere keeps the filter from before the cut-off.
            table.SourceFilterPrepared = Util.Helper.MergeWhereClauses(table.SourceWhereResolved, condition);
            table.SourceWhereResolved = table.SourceFilterPrepared;
        }
        await FinishPendingWorkAsync();
        return ResultTuple.Success;
    }
}
