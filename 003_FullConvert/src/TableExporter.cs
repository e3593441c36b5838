/*
 * Matches each replication table to a database by its alias and passes one export work item per
 * eligible table to EnqueueWorkItem on the context. After the loop it passes the count to SetStepCount and awaits WaitForIdleAsync,
 * so that call comes only after every item has been handed over.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Meta.FileStorage;
using Meta.Interfaces;
using Meta.Model;
using MetaAdapter.Base.Model;
using Util;
using WorkItems = ReplicationEngine.WorkItems;

internal sealed class TableExporter
{
    public static async Task<ResultTuple> ExportTablesAsync(IDatabase[] databases, IEnumerable<TableReplicationConfig> tables, DateTime runDate, StorageTemperature temperature, ExportContext context)
    {
        var cnt = 0;
        
        foreach (var table in tables)
        {
            var database = databases.FirstOrDefault(db => db.Name.DatabaseAlias == table.Name.DatabaseAlias);
            
            // A table whose alias matches no database gets null from FirstOrDefault and fails this
            // pattern, so it is skipped like one whose database has ShouldExport false.
            if (database is IExportDatabase { ShouldExport: true })
            {
                var exportInfo = new ExportInfo(
                    table.TargetName,
                    table.GetSourceTableColumns().Select((TableColumn column) => (ColumnModel)column).ToArray(),
                    table.GetTargetTableColumns().Select((TableColumn column) => (ColumnModel)column).ToArray(),
                    runDate,
                    temperature,
                    TableExporter.CreateTransferStatus(table)
                    , table.MergedSourceWhere);

                var workItem = new WorkItem2
                {
                    Type = WorkItems.WorkItemType.ExportData
                };
                workItem.SetExport(exportInfo);                
                // The retry count set as the target id is the same value CreateTransferStatus
                // stores as IdRunTable.
                workItem.SetTargetId(table.GetRetryCount());
                context.EnqueueWorkItem(workItem);
                cnt++;
            }
        }
        // Counts only tables that passed the export check, so this is zero when none did.
        context.SetStepCount(cnt);
        await context.WaitForIdleAsync();            
        return ResultTuple.Success;
    }
    
    private static TransferStatus CreateTransferStatus(TableReplicationConfig table)
    {
        return new TransferStatus
        {
            IdRunTable = table.GetRetryCount(),
            SourceTableName = table.Name,
            BytesPerRecord = table.GetTableOptions().BytesPerRecord,
            RecordsTotal = table.GetTableOptions().RecordsRun ?? 0
        };
    }
}
