/*
 * Queues validation work for replicated tables and waits for it to finish. RunValidationAsync
 * keeps only tables that have a validation mode and a target name and orders them largest first.
 * It then queues table-hash fetches, then record-count fetches, and starts record comparison
 * through LoadOrchestrator when any table asks for it. Each hash or count check becomes a source
 * fetch and a target fetch work item on the shared ExportContext queue, plus a second pair for the
 * external table when the warm range is cut off. Nothing here compares results; the code builds
 * loader options, enqueues the work, then awaits WaitForIdleAsync.
 */
using Meta;
using Meta.Engines;
using Meta.Interfaces;
using MetaAdapter.Base.BaseDatabases;
using ReplicationEngine.Options;
using ReplicationEngine.WorkItems;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading.Tasks;
using Util;
using Util.Extensions;

internal static class ReplicationValidator
{
    internal static async Task<ResultTuple> RunValidationAsync(ReplicationProject3 project, TableReplicationConfig[] tables, ExportContext context)
    {
        // The total is two steps per input table, counted before filtering, so skipped tables
        // still count toward it.
        context.SetStepCount(tables.Length * 2);
        IDatabase[] databases = project.GetDatabases();
        IDatabase database = project.GetPrimaryDatabase();
        ReplicationOptionsViewModel options = project.GetProjectSettings();
        // Example: tables of 50, 50 and 10 bytes with 900, 300 and 100 records are ordered 50/900,
        // 50/300, then 10/100; record counts only break ties in bytes.
        TableReplicationConfig[] ordered = tables
            .Where(table => table.GetDataValidation() != DataValidation.None && table.TargetName.HasContent())
            .OrderByDescending(table => table.GetTableOptions().Bytes)
            .ThenByDescending(table => table.GetTableOptions().Records)
            .ToArray();
        QueueTableHashValidations(databases, database, ordered, (ValueComparisonOptions) options, context);
        QueueRecordCountValidations(database, ordered, context);
        await RunRecordComparisonAsync(project, ordered, context);
        await context.WaitForIdleAsync();
        // Success is returned whenever the awaited steps complete without throwing.
        return ResultTuple.Success;
    }

    private static void QueueRecordCountValidations(IDatabase database, TableReplicationConfig[] tables, ExportContext context)
    {
        foreach (TableReplicationConfig table in tables.Where(t => t.GetDataValidation() == DataValidation.RecordCount))
        {
            string tablePath = GetTablePath(database, table.Name);
            LoaderOptions source = new LoaderOptions(DataValidation.RecordCount);
            source.SetIsStrict(true);
            source.TableName = table.Name;
            // The key name is a copy of the target name with FilePath replaced by the table's file
            // path, or by an empty string when the database is not file based.
            source.SetKeyName(table.TargetName.WithFilePath(tablePath));
            // With a cut-off hot range the source is narrowed by the partition filter, while the
            // target below uses the target filter.
            source.FilterExpression = table.HasCutOffHotRange() ? table.PartitionSourceWhere : table.SourceWhereClause;
            LoaderOptions target = new LoaderOptions(DataValidation.RecordCount);
            target.SetIsStrict(false);
            target.TableName = table.Name;
            target.SetKeyName(table.TargetName.WithFilePath(tablePath));
            target.FilterExpression = table.TargetWhereClause;
            QueueFetchWorkItems(context, source, target, table, database);
        }
    }

    private static void QueueTableHashValidations(
        IDatabase[] databases,
        IDatabase targetDatabase,
        TableReplicationConfig[] tables,
        ValueComparisonOptions comparison,
        ExportContext context)
    {
        foreach (TableReplicationConfig table in tables.Where(t => t.GetDataValidation() == DataValidation.TableHash))
        {
            // First throws InvalidOperationException if no database carries the table's alias.
            IDatabase sourceDatabase = databases.First(db => db.Name.DatabaseAlias == table.Name.DatabaseAlias);
            Meta.Loader.LoaderColumnMappingSet mappingSet = new Meta.Loader.LoaderColumnMappingSet((IEnumerable<Meta.Model.TableColumn>) table.GetSourceColumnsOfSelected(), (IEnumerable<Meta.Model.TableColumn>) table.GetTargetTableColumns());
            // Columns lacking an original or source column are dropped, and both sides build their
            // lists from this same array, so the lists have equal length and order.
            CustomizedColumn[] columns = table.GetActiveColumns()
                .Where(column => column is not null && column.OriginalColumn is not null && column.SourceColumn is not null)
                .ToArray();
            string tablePath = GetTablePath(targetDatabase, table.Name);
            LoaderOptions source = new LoaderOptions(DataValidation.TableHash);
            source.SetIsStrict(true);
            source.TableName = table.Name;
            source.SetKeyName(table.TargetName.WithFilePath(tablePath));
            source.FilterExpression = table.HasCutOffHotRange() ? table.PartitionSourceWhere : table.SourceWhereClause;
            // Source types come from the original column and target types from the source column,
            // with names taken from Name and TargetName respectively; index i on both sides
            // describes the same column.
            source.SetColumnTypes(columns.Select(column => column.OriginalColumn.DataType.ColumnType).ToArray());
            source.SetKeyColumns(columns.Select(column => column.Name).ToArray());
            // Each side's database builds the per-column expression from its own column name, type
            // and nullability.
            source.SetIgnoredColumns(columns.Select(column => sourceDatabase.SqlExpressionColumnStringContent(column.Name, column.OriginalColumn.DataType, column.OriginalColumn.NotNull, false)).ToArray());
            source.MappingSet = mappingSet;
            source.ComparisonOptions = comparison;
            LoaderOptions target = new LoaderOptions(DataValidation.TableHash);
            target.SetIsStrict(false);
            target.TableName = table.Name;
            target.SetKeyName(table.TargetName.WithFilePath(tablePath));
            target.FilterExpression = table.TargetWhereClause;
            target.SetColumnTypes(columns.Select(column => column.SourceColumn.DataType.ColumnType).ToArray());
            target.SetKeyColumns(columns.Select(column => column.TargetName).ToArray());
            target.SetIgnoredColumns(columns.Select(column => targetDatabase.SqlExpressionColumnStringContent(column.TargetName, column.SourceColumn.DataType, column.TargetNotNull, false)).ToArray());
            target.MappingSet = mappingSet;
            target.ComparisonOptions = comparison;
            QueueFetchWorkItems(context, source, target, table, targetDatabase);
        }
    }

    private static void QueueFetchWorkItems(
        ExportContext context,
        LoaderOptions source,
        LoaderOptions target,
        TableReplicationConfig table,
        IDatabase database)
    {
        // The source item is queued before the target item, and both carry the table's retry count
        // as their target id.
        WorkItem2 sourceFetch = new WorkItem2 { Type = WorkItemType.DataValidationFetch };
        sourceFetch.SetTargetId(table.GetRetryCount());
        sourceFetch.Validation = source;
        context.EnqueueWorkItem(sourceFetch);
        WorkItem2 targetFetch = new WorkItem2 { Type = WorkItemType.DataValidationFetch };
        targetFetch.SetTargetId(table.GetRetryCount());
        targetFetch.Validation = target;
        context.EnqueueWorkItem(targetFetch);
        if (!table.HasCutOffWarmRange())
            return;
        // Only Snowflake, Synapse and SQL Server (T-SQL) engines yield an external table name; any other engine
        // throws here, after the main pair is already queued.
        QualifiedName externalTableName = database.Engine.Type switch
        {
            EngineType.Snowflake => SnowflakeEngine.GetExternalTableName(target.TableName),
            EngineType.Synapse or EngineType.SQLServer => SynapseEngine.ExternalTable_GetName(target.TableName, default(DateTime?)),
            _ => throw new SwitchExpressionException(database.Engine.Type)
        };
        // The clones keep every other option; the source copy reads the external table through the
        // partition target filter, while the target copy keeps the target filter and also takes
        // the external name as its key name.
        LoaderOptions sourceExternal = source.Clone();
        sourceExternal.TableName = externalTableName;
        sourceExternal.FilterExpression = table.PartitionTargetWhere;
        LoaderOptions targetExternal = target.Clone();
        targetExternal.TableName = externalTableName;
        targetExternal.SetKeyName(externalTableName);
        WorkItem2 sourceExternalFetch = new WorkItem2 { Type = WorkItemType.DataValidationFetch };
        sourceExternalFetch.SetTargetId(table.GetRetryCount());
        sourceExternalFetch.Validation = sourceExternal;
        context.EnqueueWorkItem(sourceExternalFetch);
        WorkItem2 targetExternalFetch = new WorkItem2 { Type = WorkItemType.DataValidationFetch };
        targetExternalFetch.SetTargetId(table.GetRetryCount());
        targetExternalFetch.Validation = targetExternal;
        context.EnqueueWorkItem(targetExternalFetch);
    }

    private static string GetTablePath(IDatabase database, QualifiedName name)
    {
        return (database as BaseFileDatabase)?.GetTablePath(name) ?? string.Empty;
    }

    private static Task RunRecordComparisonAsync(ReplicationProject3 project, TableReplicationConfig[] tables, ExportContext context)
    {
        // When no table asks for record comparison nothing starts; otherwise all ordered tables,
        // whatever their mode, go to LoadOrchestrator.
        if (!tables.Where(table => table.GetDataValidation() == DataValidation.RecordComparison).ToArray().HasItems())
            return Task.CompletedTask;
        return LoadOrchestrator.RunAsync(project, tables.ToArray(), context, false, null);
    }
}
