/*
 * The planner's stages (issue 11): which stages an operation runs (GetProgressStages, from the
 * ProgressStagePlanner in ReplicationPlanner.6.cs), what each stage does (ExecuteCurrentStage: one
 * of the planner's stage methods or one of the job helpers that queue work items through the
 * planner's ExportContext), the mapping of tables onto a database (ReplicateTablesAsync), and the
 * disconnect that ends every run (RunCleanupAsync). A stage with no work of its own in this version
 * succeeds at once.
 */
#nullable disable

using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

using Meta.Interfaces;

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
        ProgressStage.CreatingTables => CreateTablesAsync(),
        ProgressStage.DeltaCopyPreparation => CreateCopyWorkItems(),
        ProgressStage.CutOffHot or ProgressStage.CutOffWarm => ResolveOrInitializeTables(),
        ProgressStage.ExportData => TableExporter.ExportTablesAsync(GetDatabases(), GetTables(), GetStartedAt(), GetTemperature(), GetContext()),
        ProgressStage.Copying or ProgressStage.TransferData => CopyTableData(),
        ProgressStage.CreatingIndexes => CreateIndexesAsync(),
        ProgressStage.CreatingSequences => CreateSequencesAsync(),
        ProgressStage.SynchronizeData => CleanupTableFkAsync(null, null),
        ProgressStage.CompareData => ComparisonRunner.RunComparisonAsync(GetTables(), GetContext()),
        ProgressStage.DataValidationFetch => ReplicationValidator.RunValidationAsync(Catalog, GetTables(), GetContext()),
        ProgressStage.DataValidationCompare => TableProcessor.ProcessTablesAsync(GetPrimaryDatabase(), GetTables(), GetContext()),
        _ => Task.FromResult(ResultTuple.Success)
    };

    /// <summary>Reads the metadata of the run's databases and keeps the tables the catalog knows.</summary>
    private async Task<ResultTuple> ReadMetadataAsync()
    {
        await new DatabaseScope { Planner = this }.LoadDatabasesForSqlFetch();
        return ResultTuple.Success;
    }

    private async Task<ResultTuple> MapTablesAsync()
    {
        await ReplicateTablesAsync(GetPrimaryDatabase(), Catalog.GetTables().ToArray(), GetTables(), true);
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

    /// <summary>Every run ends with its workers disconnected, whatever happened before.</summary>
    private Task RunCleanupAsync() => DisconnectAsync();
}
