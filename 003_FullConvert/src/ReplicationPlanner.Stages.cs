/*
 * The planner's stages: which stages an operation runs (GetProgressStages, from the
 * ProgressStagePlanner in ReplicationPlanner.StagePlanning.cs), what each stage does (ExecuteCurrentStage: one
 * of the planner's stage methods or one of the job helpers that queue work items through the
 * planner's ExportContext), the mapping of tables onto a database (ReplicateTablesAsync), and the
 * disconnect that ends every run (RunCleanupAsync). A stage with no work of its own in this version
 * succeeds at once.
 */
#nullable disable

using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

using Meta;
using Meta.Interfaces;

using MetaAdapter.Base.Import;

using ReplicationEngine;

using Util;

public sealed partial class ReplicationPlanner
{
    private ProgressStage[] GetProgressStages()
    {
        var planner = new ProgressStagePlanner { Owner = this, Stages = new List<ProgressStage>() };
        planner.Stages.Add(ProgressStage.Connecting);
        if (planner.ShouldFetchSchema())
        {
            planner.Stages.Add(ProgressStage.ReadingMetadata);
        }

        switch (GetOperation())
        {
            case ReplicationOperation.MetadataFetch:
                break;
            case ReplicationOperation.FetchDdl:
                planner.Stages.Add(ProgressStage.FetchingDdl);
                break;
            case ReplicationOperation.DataComparison or ReplicationOperation.ComparisonByRowVersion or ReplicationOperation.RowVersionComparison:
                planner.PlanCompareStages();
                break;
            case ReplicationOperation.DataReplication or ReplicationOperation.ComparedDiffReplication or ReplicationOperation.SyncAndValidate:
                planner.Stages.Add(ProgressStage.Mapping);
                planner.Stages.Add(ProgressStage.SynchronizeData);
                planner.PlanValidationStages();
                break;
            default:
                planner.Stages.Add(ProgressStage.RunningCustomScriptsBefore);
                planner.PlanFullStages();
                planner.PlanValidationStages();
                planner.Stages.Add(ProgressStage.RunningCustomScriptsAfter);
                break;
        }

        return planner.Stages.ToArray();
    }

    private Task<ResultTuple> ExecuteCurrentStage() => GetStage() switch
    {
        ProgressStage.Connecting => DatabaseConnector.ConnectAndReplicateAsync(GetDatabases(), GetPrimaryDatabase(), GetStorage(), GetContext()),
        ProgressStage.ReadingMetadata => ReadMetadataAsync(),
        ProgressStage.RunningCustomScriptsBefore => ScriptRunner.RunScriptsAsync(false, Options, GetContext()),
        ProgressStage.RunningCustomScriptsAfter => ScriptRunner.RunScriptsAsync(true, Options, GetContext()),
        ProgressStage.FetchingDdl => DdlFetcher.FetchAllDdlAsync(GetDatabases(), GetContext()),
        ProgressStage.TableRecordCount => RecordCounter.RunRecordCountsAsync(GetTables(), GetStorage(), GetContext()),
        ProgressStage.Mapping => MapTablesAsync(),
        ProgressStage.ConversionPrepare => MigrateThroughIntermediateAsync(),
        ProgressStage.CreatingSchemas => CreateOrFetchSchemas(),
        ProgressStage.DroppingTables => DropDeferredCreateTables(),
        ProgressStage.TruncatingTables => DropExistingTablesAsync(),
        ProgressStage.CreatingTables => StartConversionAsync(),
        ProgressStage.DeltaCopyPreparation => CreateCopyWorkItems(),
        ProgressStage.CutOffHot or ProgressStage.CutOffWarm => ResolveOrInitializeTables(),
        ProgressStage.ExportData => TableExporter.ExportTablesAsync(GetDatabases(), GetTables(), GetStartedAt(), GetTemperature(), GetContext()),
        ProgressStage.Copying or ProgressStage.TransferData => CopyTableData(),
        ProgressStage.CreatingIndexes => CreateIndexesAsync(),
        ProgressStage.DropMySqlTempIndexes => DropMySqlTempIndexesAsync(),
        ProgressStage.CreatingSequences => CreateSequencesAsync(),
        ProgressStage.Disconnecting => DisconnectWorkersAsync(),
        // The foreign keys of the created tables (the restored method's name hides it: ReplicationPlanner.DataMigrator.cs).
        ProgressStage.CreatingForeignKeys => UpdateTargetMetadata(),
        ProgressStage.ConversionCleanup => FinishConversionAsync(),
        ProgressStage.SynchronizeData => CleanupTableFkAsync(null, null),
        // A data comparison compares the rows; the comparisons by row version compare the version column's range.
        ProgressStage.CompareData => GetOperation() == ReplicationOperation.DataComparison
            ? CompareTablesAsync()
            : ComparisonRunner.RunComparisonAsync(GetTables(), GetContext()),
        ProgressStage.DataValidationFetch => ReplicationValidator.RunValidationAsync(Catalog, GetTables(), GetContext()),
        ProgressStage.DataValidationCompare => TableProcessor.ProcessTablesAsync(GetPrimaryDatabase(), GetTables(), GetContext()),
        // Cleanup before a retry: the rows each queued table load wrote are removed (no stage planner here adds this stage).
        ProgressStage.CleanupFailedRunTasks => DataLoadWorkflow.ExecuteDataLoad(GetContext()),
        _ => Task.FromResult(ResultTuple.Success)
    };

    /// <summary>
    /// Reads the metadata of the run's databases through the workers (the names only for a
    /// metadata fetch; the full metadata of the sources and the target for the other operations,
    /// then one read per table where an engine cannot read all tables at once), and keeps the
    /// tables the catalog knows.
    /// </summary>
    private async Task<ResultTuple> ReadMetadataAsync()
    {
        var scope = new DatabaseScope { Planner = this, Databases = GetDatabases(), TargetRequest = new MetadataRequest { IsTarget = true } };
        bool namesOnly = GetOperation() == ReplicationOperation.MetadataFetch;
        await (namesOnly ? scope.QueueAllMetadata() : scope.QueueSourceAndTargetMetadata());
        await scope.LoadDatabasesForSqlFetch();
        if (!namesOnly)
        {
            await scope.QueueTableMetadata(false);
        }

        return ResultTuple.Success;
    }

    private async Task<ResultTuple> MapTablesAsync()
    {
        await ReplicateTablesAsync(GetPrimaryDatabase(), Catalog.GetTables().ToArray(), GetTables(), true);
        // The comparison keys come from the source tables' keys, which the run has read by now
        // (PrepareTablesAsync resolved them before the metadata was read).
        if (!OperationKind.HasConversion(GetOperation()))
        {
            foreach (TableReplicationConfig table in GetTables())
            {
                table.ResolveComparisonKeys(GetTableDatabase(table).FindTable(table.Name));
            }
        }

        return ResultTuple.Success;
    }

    /// <summary>
    /// The target starts the conversion before its tables are created, as 004's DatabaseImporter
    /// does it (whose ReplicationTable[] and ExportOptions the planner does not hold): its importers
    /// set up, then ConversionStart with the run's target tables.
    /// </summary>
    private async Task<ResultTuple> StartConversionAsync()
    {
        await IDataImporter.SetupAll(GetPrimaryDatabase(), GetCancellationToken());
        await GetPrimaryDatabase().ConversionStart(GetTables().Where(t => !t.TargetName.IsNullOrEmpty()).Select(t =>
        {
            var table = GetPrimaryDatabase().NewTable(t.TargetName);
            table.AddColumn(t.GetTargetTableColumns());
            return table;
        }).ToArray());
        return await CreateTablesAsync();
    }

    /// <summary>
    /// The target finishes the conversion with the run's label, as 004's ConversionRunner does it: a
    /// failure is reported as a message, and the importers are cleaned up either way.
    /// </summary>
    private async Task<ResultTuple> FinishConversionAsync()
    {
        Result finish = await GetPrimaryDatabase().ConversionFinish(GetDatabases(), currentLabel, GetCancellationToken());
        if (!finish)
            ReportMessage(null, finish.Message);
        await IDataImporter.CleanupAll(GetPrimaryDatabase());
        return ResultTuple.Success;
    }

    /// <summary>
    /// Maps the tables onto the database, then gives foreign-key columns their referenced types
    /// across the whole set, then builds indexes, constraints and foreign keys when asked.
    /// </summary>
    private Task ReplicateTablesAsync(IDatabase database, TableReplicationConfig[] allTables, TableReplicationConfig[] tables, bool withIndexes)
    {
        var state = new ReplicateTablesState { Tables = allTables, Database = database, Owner = this, Settings = Plan };
        Parallel.ForEach(tables, state.CreateTable);
        Parallel.ForEach(tables, state.ApplyTableScope);
        if (withIndexes)
        {
            foreach (var table in tables)
            {
                state.CreateIndexes(table);
                state.ReplicateForeignKeys(table);
            }
        }

        return Task.CompletedTask;
    }

    /// <summary>
    /// Queues one CompareData item per table that exists on the target: both sides are read in the
    /// order of the table's comparison key (all mapped columns when it has none) and the rows that
    /// were added, changed or deleted go to the diff files the review screens read.
    /// </summary>
    private async Task<ResultTuple> CompareTablesAsync()
    {
        TableReplicationConfig[] tables = GetTables();
        Notifier.SetCounter(tables.Length);
        foreach (TableReplicationConfig table in tables)
        {
            Meta.Model.Table targetTable = GetPrimaryDatabase().FindTable(table.TargetName);
            if (targetTable is null || !table.IsMappingAllowed(Catalog.Type, Options))
            {
                ReportMessage(table.GetRetryCount(), $"{table.Name}: no table {table.TargetName} to compare with on the target.");
                continue;
            }

            var mapping = new Meta.Loader.LoaderColumnMappingSet(table.GetSourceTableColumns(), table.GetTargetTableColumns());
            string[] keys = table.GetComparisonKey().Where(mapping.ContainsSource).ToArray();
            var item = new WorkItem2 { Type = ReplicationEngine.WorkItems.WorkItemType.CompareData, Context = GetStorage() };
            item.SetTargetId(table.GetRetryCount());
            item.SetComparison(new ComparisonInfo
            {
                Stats = new TableStats { IdRunTable = table.GetRetryCount(), RecordsTotal = table.GetTableOptions().RecordsRun ?? 0 },
                SourceName = table.Name,
                TargetName = targetTable.Name,
                ColumnMappings = mapping,
                KeyColumns = keys.Length != 0 ? keys : mapping.GetSourceColumnNames(),
                SourceWhere = table.MergedSourceWhere,
                TargetWhere = table.MergedTargetWhere,
                Options = DefaultComparisonOptions,
                DiffPath = Catalog.GetProjectTempFile()
            });
            EnqueueSourceTarget(item);
        }

        await WaitForIdleAsync();
        return ResultTuple.Success;
    }

    /// <summary>
    /// A created table whose auto-increment column took the engine's temporary key
    /// (TableReplicationConfig.BuildCreateTableSql) drops it where one of its indexes starts with
    /// that column; otherwise the key stays, since the column needs one.
    /// </summary>
    private async Task<ResultTuple> DropMySqlTempIndexesAsync()
    {
        if (GetPrimaryDatabase().Engine is not Meta.Engines.MySqlEngine engine)
        {
            return ResultTuple.Success;
        }

        foreach (TableReplicationConfig table in GetTables().Where(static t => t.Status.TableStatus() == TableCreationStatus.Created))
        {
            CustomizedColumn column = table.GetSelectedColumns().FirstOrDefault(static c => c.TargetIncrementing);
            if (column is null || !table.GetIndexes().Any(i => i.CustomizedColumns.FirstOrDefault()?.Name == column.Name))
            {
                continue;
            }

            var index = new IndexDefinition2();
            index.SetTargetObjectName(table.TargetName);
            index.SetIndexName(engine.AutoIncrementIndexName(table.TargetName));
            var item = new WorkItem2 { Type = ReplicationEngine.WorkItems.WorkItemType.DropMySqlTempIndex, Context = GetStorage() };
            item.SetTargetId(table.GetRetryCount());
            item.SetIndex(index);
            EnqueueSourceTarget(item);
        }

        await WaitForIdleAsync();
        return ResultTuple.Success;
    }

    /// <summary>
    /// Every worker closes its connections. Work still counted from a stage that ended early
    /// (cancelled, failed) is dropped first, so the wait covers the disconnects only.
    /// </summary>
    private async Task<ResultTuple> DisconnectWorkersAsync()
    {
        ResetQueue();
        EnqueueSourceTarget(new WorkItem2 { Type = ReplicationEngine.WorkItems.WorkItemType.Disconnect });
        await WaitForIdleAsync();
        return ResultTuple.Success;
    }

    /// <summary>Every run ends with its workers disconnected, whatever happened before.</summary>
    private Task RunCleanupAsync() => DisconnectAsync();
}
