/*
 * Queues storage cleanup work items, hands each one to the export options callback and then waits
 * for the queue to drain. Both entry points take the storage settings from the export info when
 * the database is an export database that should export, and from the connection info otherwise.
 * They act only when a storage type is set and the data handling matches: Export for the export
 * cleanup, Download for the qualified-name cleanup.
 */
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Meta;
using Meta.ConnInfos;
using Meta.FileStorage;
using Meta.Interfaces;
using ReplicationEngine.WorkItems;
using Util;

internal static class StorageCleanupScheduler
{
    /// <summary>
    /// Builds a StorageCleanup work item that targets the connection and storage, then passes it to
    /// OnExportItem.
    /// </summary>
    private static void ScheduleStorageCleanup(ExportOptions options, ConnInfo connInfo, StorageConnInfo storage,
                                               StorageTemperature? temperature)
    {
        // A temperature applies only to storage with ImportPathStructure; otherwise it is cleared
        // to null, so a Cold request becomes a cleanup with no temperature.
        var effectiveTemperature = !storage.ImportPathStructure ? null : temperature;
        var target = new StorageTarget { ConnInfo = connInfo, StorageConnInfo = storage, Temperature = effectiveTemperature };
        var state = new WorkItemState();
        state.SetWorkItemType(WorkItemType.StorageCleanup);
        state.SchemaSettings = target;
        options.OnExportItem.Invoke(state);
    }

    /// <summary>
    /// Table-level cleanup targets a single table name marked read-only and sets no storage info or
    /// temperature.
    /// </summary>
    private static void ScheduleTableCleanup(ExportOptions options, ConnInfo connInfo, QualifiedName name)
    {
        var target = new StorageTarget { ConnInfo = connInfo, TableName = name, IsReadOnly = true };
        var state = new WorkItemState();
        state.SetWorkItemType(WorkItemType.StorageCleanup);
        state.SchemaSettings = target;
        options.OnExportItem.Invoke(state);
    }

    internal static async Task<ResultTuple>
        CleanupExportAsync(IDatabase database,
             ConnInfo connInfo,
             ExportOptions options)
    {
        StorageConnInfo storage;

        if (database is IExportDatabase
            {
                ShouldExport: true
            } exportDatabase)
        {
            // connInfo is replaced by the database's own info, so the queued items use that info
            // instead of the argument.
            connInfo = database.Info;
            storage  = exportDatabase.ExportInfo;
        }
        else
        {
            storage = connInfo.StorageConnInfo;
        }

        if (storage.StorageType != default &&
            storage.DataHandling == StorageDataHandling.Export)
        {
            if (storage.ImportPathStructure)
            {
                ScheduleStorageCleanup(options,
                    connInfo,
                    storage,
                    StorageTemperature.Cold);

                ScheduleStorageCleanup(options,
                    connInfo,
                    storage,
                    StorageTemperature.Hot);
            }
            else
            {
                ScheduleStorageCleanup(options,
                    connInfo,
                    storage,
                    null);
            }
        }

        // Queues one more Cold item under the same condition; without ImportPathStructure, that
        // item reaches the queue with a null temperature.
        if (storage.StorageType != default &&
            storage.DataHandling == StorageDataHandling.Export)
        {
            ScheduleStorageCleanup(options,
                connInfo,
                storage,
                StorageTemperature.Cold);
        }

        // DrainAsync is awaited once, after every item for this call has been queued.
        await options.DrainAsync.Invoke();

        return ResultTuple.Success;
    }

    internal static async Task<ResultTuple>
        CleanupQualifiedNamesAsync(IDatabase database,
            ConnInfo connInfo,
            IEnumerable<QualifiedName?>
                names,
            ExportOptions options)
    {
        StorageConnInfo storage;

        if (database is IExportDatabase
            {
                ShouldExport: true
            } exportDatabase)
        {
            connInfo = database.Info;
            storage  = exportDatabase.ExportInfo;
        }
        else
        {
            storage = connInfo.StorageConnInfo;
        }

        if (storage.StorageType != default &&
            storage.DataHandling == StorageDataHandling.Download)
        {
            if (storage.ImportPathStructure)
            {
                ScheduleStorageCleanup(options,
                    connInfo,
                    storage,
                    StorageTemperature.Cold);

                ScheduleStorageCleanup(options,
                    connInfo,
                    storage,
                    StorageTemperature.Hot);
            }
            else
            {
                ScheduleStorageCleanup(options,
                    connInfo,
                    storage,
                    null);
            }
        }

        // This is read after the possible replacement above, so an exporting database supplies its
        // own external storage settings.
        var external = connInfo.StorageExternalConnInfo;

        if (external.StorageType != default &&
            external.DataHandling == StorageDataHandling.Download)
        {
            // Null and empty names are skipped; each remaining name gets its own table cleanup
            // item, so a duplicate name is queued twice.
            foreach (var name in
                     names.Where(n => n != null && !n.IsEmpty()))
            {
                ScheduleTableCleanup(options,
                    connInfo,
                    name!);
            }
        }

        await options.DrainAsync.Invoke();

        return ResultTuple.Success;
    }
}
