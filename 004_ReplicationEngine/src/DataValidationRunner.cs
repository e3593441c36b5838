/*
 * Queues data-validation fetch work for replicated tables and then waits for it to finish.
 * RunComparisonAsync keeps the tables whose validation is enabled and that have a target name,
 * puts the largest first, and hands them to three builders. The builders cover table hashes,
 * record counts and record comparison. Each hash or count table yields a paired enabled and
 * disabled ReplicationSpec, plus a second pair for an external table when warm columns are cut
 * off. Every spec becomes a DataValidationFetch work item passed to options.OnExportItem, and
 * DrainAsync runs only after all builders have queued their items.
 */
using MetaAdapter.Base.BaseDatabases;
using Meta.Loader;
using Meta.Engines;
using Meta.Interfaces;
using Meta;
using ReplicationEngine.Options;
using ReplicationEngine.WorkItems;
using System;
using System.Linq;
using System.Threading.Tasks;
using Util;
using Util.Extensions;

internal static class DataValidationRunner
{
  internal static async Task<ResultTuple> RunComparisonAsync(
    ReplicationProject project,
    ReplicationTable[] orderedRecords,
    ExportOptions options)
  {
    // The total is set from every input table, before filtering, at two per table: 5 tables give
    // 10 operations.
    options.Source.SetTotalCount(orderedRecords.Length * 2);
    await options.Source.OnUpdateProgressAsync();

    Meta.Interfaces.IDatabase[] databases = project.GetDatabases();
    Meta.Interfaces.IDatabase targetDatabase = project.GetTargetDatabase();
    ReplicationSettings stackOptions = project.GetOptions();

    // Sorts by bytes, then by records, both descending, so a 2 GB table is queued before a 1 GB
    // one and equal sizes fall back to row count.
    ReplicationTable[] validOrderedRecords = orderedRecords
      .Where(
        record =>
          record.GetDataValidation() != DataValidation.None
          && record.GetTargetName().HasContent())
      .OrderByDescending(record => record.GetTableSettings().Bytes)
      .ThenByDescending(record => record.GetTableSettings().Records)
      .ToArray();

    // The explicit cast requires the project settings to convert to ValueComparisonOptions;
    // otherwise this line throws.
    BuildFetchValidationWorkItems(
      databases,
      targetDatabase,
      validOrderedRecords,
      (ReplicationEngine.Options.ValueComparisonOptions)stackOptions,
      options);

    BuildFetchDataValidationWorkItems(targetDatabase, validOrderedRecords, options);
    await BuildFetchSchemaValidationWorkItemsAsync(project, validOrderedRecords, options);

    // Waiting here only after all three builders ensures the drain covers every queued item.
    await options.DrainAsync();

    return ResultTuple.Success;
  }

  private static void BuildFetchValidationWorkItems(
    Meta.Interfaces.IDatabase[] databases,
    Meta.Interfaces.IDatabase targetDatabase,
    ReplicationTable[] orderedRecords,
    ReplicationEngine.Options.ValueComparisonOptions valueComparison,
    ExportOptions options)
  {
    ReplicationTable[] selectedRecords = orderedRecords
      .Where(record => record.GetDataValidation() == DataValidation.TableHash)
      .ToArray();

    foreach (ReplicationTable record in selectedRecords)
    {
      // First throws InvalidOperationException if no project database has the table's source
      // alias.
      Meta.Interfaces.IDatabase sourceDatabase = databases.First(database => database.Name.DatabaseAlias == record.GetSourceName().DatabaseAlias);
      LoaderColumnMappingSet columnMappingSet = new LoaderColumnMappingSet(
        record.GetColumnsByTargetPolicy(),
        record.GetColumnsByLob());
      // Only columns with both a source and a target column are kept, and the same filtered order
      // feeds the three parallel arrays below.
      ColumnDefinition[] primaryKeyValues = record.GetWritableColumns()
        .Where(mapping => mapping is not null && mapping.SourceColumn2 is not null && mapping.TargetColumn2 is not null)
        .ToArray();

      // This is an empty string unless the target is a file database.
      string filePath = TryGetFilePath(targetDatabase, record.GetSourceName());

      ReplicationSpec trueItem = new ReplicationSpec(DataValidation.TableHash);
      trueItem.SetEnabled(true);
      trueItem.SourceName = record.GetSourceName();
      trueItem.SetTargetName(record.GetTargetName().WithFilePath(filePath));
      // Tables with cut-off columns are filtered by the prepared source filter instead of the
      // plain source WHERE clause.
      trueItem.Label = record.HasCutOffColumns() ? record.SourceFilterPrepared : record.SourceWhereClause;
      trueItem.SetColumnTypes(primaryKeyValues
        .Select(mapping => mapping.SourceColumn2.DataType.ColumnType)
        .ToArray());
      trueItem.SetColumnNames(primaryKeyValues
        .Select(mapping => mapping.GetColumnName())
        .ToArray());
      // Each expression is built in the source database's own SQL dialect from the column's source
      // type and nullability.
      trueItem.SetIgnoredColumns(primaryKeyValues
        .Select(mapping => sourceDatabase.SqlExpressionColumnStringContent(mapping.GetColumnName(), mapping.SourceColumn2.DataType, mapping.SourceColumn2.NotNull, false))
        .ToArray());
      trueItem.ColumnMappings = columnMappingSet;
      trueItem.ComparisonOptions = valueComparison;

      // This is the counterpart to trueItem, built from the target columns, the target database
      // dialect and TargetWhereClause. Both items share one columnMappingSet instance.
      ReplicationSpec falseItem = new ReplicationSpec(DataValidation.TableHash);
      falseItem.SetEnabled(false);
      falseItem.SourceName = record.GetSourceName();
      falseItem.SetTargetName(record.GetTargetName().WithFilePath(filePath));
      falseItem.Label = record.TargetWhereClause;
      falseItem.SetColumnTypes(primaryKeyValues
        .Select(mapping => mapping.TargetColumn2.DataType.ColumnType)
        .ToArray());
      falseItem.SetColumnNames(primaryKeyValues
        .Select(mapping => mapping.GetDataType())
        .ToArray());
      falseItem.SetIgnoredColumns(primaryKeyValues
        .Select(mapping => targetDatabase.SqlExpressionColumnStringContent(mapping.GetDataType(), mapping.TargetColumn2.DataType, mapping.GetNotNull(), false))
        .ToArray());
      falseItem.ColumnMappings = columnMappingSet;
      falseItem.ComparisonOptions = valueComparison;

      AddWorkItems(options, trueItem, falseItem, record, targetDatabase);
    }
  }

  private static void BuildFetchDataValidationWorkItems(
    Meta.Interfaces.IDatabase targetDatabase,
    ReplicationTable[] orderedRecords,
    ExportOptions options)
  {
    ReplicationTable[] collectionRecords = orderedRecords
      .Where(record => record.GetDataValidation() == DataValidation.RecordCount)
      .ToArray();

    foreach (ReplicationTable record in collectionRecords)
    {
      string filePath = TryGetFilePath(targetDatabase, record.GetSourceName());

      // Count items carry only names and a label, with no column lists, mappings or comparison
      // options.
      ReplicationSpec trueItem = new ReplicationSpec(DataValidation.RecordCount);
      trueItem.SetEnabled(true);
      trueItem.SourceName = record.GetSourceName();
      trueItem.SetTargetName(record.GetTargetName().WithFilePath(filePath));
      trueItem.Label = record.HasCutOffColumns() ? record.SourceFilterPrepared : record.SourceWhereClause;

      ReplicationSpec falseItem = new ReplicationSpec(DataValidation.RecordCount);
      falseItem.SetEnabled(false);
      falseItem.SourceName = record.GetSourceName();
      falseItem.SetTargetName(record.GetTargetName().WithFilePath(filePath));
      falseItem.Label = record.TargetWhereClause;

      AddWorkItems(options, trueItem, falseItem, record, targetDatabase);
    }
  }

  private static void AddWorkItems(
    ExportOptions options,
    ReplicationSpec trueItem,
    ReplicationSpec falseItem,
    ReplicationTable record,
    Meta.Interfaces.IDatabase targetDatabase)
  {
    // The enabled item is always queued before the disabled one.
    AddWorkItem(options, record, trueItem);
    AddWorkItem(options, record, falseItem);

    if (record.HasCutOffWarmColumns())
    {
      // The switch has no default arm, so any other engine type raises SwitchExpressionException.
      QualifiedName externalTableName = targetDatabase.Engine.Type switch
      {
        EngineType.Snowflake => SnowflakeEngine.GetExternalTableName(falseItem.SourceName),
        EngineType.Databricks or EngineType.Synapse => SynapseEngine.ExternalTable_GetName(falseItem.SourceName),
      };

      // The extra pair copies the queued specs and replaces their source with the external table.
      // Only the enabled copy gets TargetFilterPrepared as its label.
      ReplicationSpec extTrueItem = trueItem.Clone();
      extTrueItem.SourceName = externalTableName;
      extTrueItem.Label = record.TargetFilterPrepared;

      ReplicationSpec extFalseItem = falseItem.Clone();
      extFalseItem.SourceName = externalTableName;
      // The disabled copy is pointed at the external table as its target too, so this pair drops
      // the file path set earlier.
      extFalseItem.SetTargetName(externalTableName);

      AddWorkItem(options, record, extTrueItem);
      AddWorkItem(options, record, extFalseItem);
    }
  }

  private static void AddWorkItem(
    ExportOptions options,
    ReplicationTable record,
    ReplicationSpec dataValidation)
  {
    WorkItemState workItem = new WorkItemState();
    workItem.SetWorkItemType(WorkItemType.DataValidationFetch);
    // The table id ties each fetch item back to its ReplicationTable.
    workItem.SetSourceSlice(record.GetRunId());
    workItem.DataValidation = dataValidation;
    options.OnExportItem(workItem);
  }

  private static string TryGetFilePath(Meta.Interfaces.IDatabase database, QualifiedName tableName)
  {
    // This falls back to an empty string when the database is not a BaseFileDatabase or
    // GetTablePath returns null.
    return (database as BaseFileDatabase)?.GetTablePath(tableName) ?? string.Empty;
  }

  private static Task BuildFetchSchemaValidationWorkItemsAsync(
    ReplicationProject project,
    ReplicationTable[] orderedRecords,
    ExportOptions options)
  {
    ReplicationTable[] schemaRecords = orderedRecords
      .Where(record => record.GetDataValidation() == DataValidation.RecordComparison)
      .ToArray();

    // With no RecordComparison tables, a completed task is returned and ReplicationJobs is never
    // called.
    if (schemaRecords.HasItems() == false)
    {
      return Task.CompletedTask;
    }

    // The full ordered set is passed here as a new array, not just schemaRecords.
    return ReplicationJobs.RunComparisonAsync(
      project,
      orderedRecords.ToArray(),
      options,
      false,
      null);
  }
}
