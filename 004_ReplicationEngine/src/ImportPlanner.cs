/*
 * Turns a replication table and its slice file into an import work item and passes it to the
 * verify callback. A static lock serializes all calls. Two static name sets, one for the warehouse
 * tier and one for the rest, let a table that is not ingested per slice be queued only once per
 * tier. Settings come from the table's columns and mappings, and then the destination engine's
 * creator adds SQL scripts built from them.
 */
using System.Collections.Concurrent;
using Meta;
using Meta.FileStorage;
using Meta.Interfaces;
using Meta.Model;
using MetaAdapter.Base.Import;
using MetaAdapter.Base.Model;
using ReplicationEngine.WorkItems;
using Util.Extensions;

public static class ImportPlanner
{
    /// <summary>
    /// Held for all of StartImport, which makes the check-then-add on the name sets atomic across
    /// callers.
    /// </summary>
    public static Lock lockHandleLastSlice = new();
    public static readonly ConcurrentBag<QualifiedName> createdTables = [];
    public static readonly ConcurrentBag<QualifiedName> createdStagingTables = [];

    internal static Task StartImport(IDatabase[] databases, IDatabase destDatabase, ReplicationTable importItem,
        int partition, string filename, DateTime timestampUtc, ExportOptions tableUpdate)
    {
        try
        {
            using var lockAddToImportFiles = ImportPlanner.lockHandleLastSlice.EnterScope();

            // Per-slice tables are queued on every call. The name is recorded before the item is
            // built, so if a later step throws, that table is still skipped on later calls.
            if (!importItem.IsSlicedIngest())
            {
                if (importItem.GetStorageTemperature() == StorageTemperature.Warehouse)
                {
                    if (createdStagingTables.Contains(importItem.GetTargetName()))
                        return Task.CompletedTask;
                    else
                        createdStagingTables.Add(importItem.GetTargetName());
                }
                else
                {
                    if (createdTables.Contains(importItem.GetTargetName()))
                        return Task.CompletedTask;
                    else
                        createdTables.Add(importItem.GetTargetName());
                }

                // Clears the mappings and re-adds them from ColumnMappingsArray, so the item's
                // mappings match the array exactly.
                if(importItem.ColumnMappingsArray?.Length > 0)
                {
                    importItem.ClearColumnMappings();
                    importItem.ColumnMappingsArray.ForEach(importItem.AddColumnMapping);
                }
            }

            // A latin1 MySQL source makes this true, while utf8 or non-MySQL sources give false.
            var isUtf16 = databases.Any(d => d.Engine.Type == EngineType.MySQL && d.Info.Charset.HasContent() && d.Info.Charset != "utf8");

            var hasIdentity = importItem.GetWritableColumns().Any(id => id.GetIncrementing());

            var tableColumns = importItem.GetComputedColumns();

            // HasUnloadedTargetColumns is true when the selected and computed column counts
            // differ, for example 5 selected against 4 computed.
            var importDataSettings = new DataImportSettings
            {
                TableNameSource = importItem.GetTargetName(),
                TableNameTarget = importItem.GetTargetName(),

                Columns = [.. tableColumns.Select(tb => (ColumnModel)tb)],

                HasUnloadedTargetColumns = importItem.GetSelectedColumns().Length !=
                                           tableColumns.Length,

                ColumnsIntermidiate =
                [
                    .. importItem.ColumnMappingsArray?.Where(ic => ic is not null && ic.IsNullable() && ic.TargetColumn2 is not null).Select(ic => (ColumnModel)ic.TargetColumn2!) ?? []
                ],

                Timestamp = timestampUtc,
                Partition = partition,
                Utf16 = isUtf16,

                IdentityInsert = hasIdentity,
                IngestionCodeCustom = importItem.IsIngestionCodeCustom() ? importItem.IngestionCodeCustom : null,

                IsIngestionPerSlice = importItem.IsSlicedIngest(),
                FileName = filename
            };

            // An engine type with no creator throws here and is logged below. Scripts are built
            // last because GetScripts reads the finished settings.
            var creator = IDataImporter.Creators[destDatabase.Engine.Type];
            importDataSettings.SqlScripts = creator.GetScripts(importItem.GetStorageTemperature(), destDatabase, importDataSettings);

            var command = new ImportSettingsHolder();
            command.SetSettings(importDataSettings);
            var workItem = new WorkItemState();
            workItem.SetWorkItemType(WorkItemType.ImportData);
            workItem.SetImportDataInfo(command);
            workItem.SetSourceSlice(importItem.GetRunId());

            tableUpdate.OnVerifyItem.Invoke(workItem);


        }
        catch (Exception ex)
        {
            // Errors are logged and never rethrown, and a completed task is always returned.
            tableUpdate.ErrorLogger.Invoke(importItem?.GetRunId(), "Error initiating import", ex);
        }

        return Task.CompletedTask;
    }
}
