/*
 * Builds one data-validation work item per eligible table, plus one for the external cut-off table
 * on data warehouse engines. It adds the items to the export context, largest first, and flushes
 * once at the end.
 */
using System.Runtime.CompilerServices;
using Meta;
using Meta.Engines;
using Meta.Interfaces;
using ReplicationEngine.WorkItems;
using Util;

/// <summary>
/// Queues data validation work items for the tables of a replication.
/// </summary>
internal static class TableProcessor
{
    internal static async Task<ResultTuple> ProcessTablesAsync(IDatabase database, TableReplicationConfig[] tables, ExportContext context)
    {
        // Tables without validation settings or a target name are skipped. Bytes decide the order
        // and records break ties. For example, 5 GB/1M rows, 5 GB/3M rows and 8 GB/1 row come out
        // as 8 GB, then 5 GB/3M, then 5 GB/1M.
        var orderedTables = tables
            .Where(table => table.GetDataValidation() != default && table.TargetName.HasContent())
            .OrderByDescending(table => table.GetTableOptions().Bytes)
            .ThenByDescending(table => table.GetTableOptions().Records);

        foreach (var table in orderedTables)
        {
            AddValidationWorkItem(table, table.Name);

            if (database.Engine.IsDataWarehouse && table.HasCutOffWarmRange())
            {
                // Also validate the external table that holds the cut-off range.
                var externalName = database.Engine.Type switch
                {
                    EngineType.Snowflake => SnowflakeEngine.GetExternalTableName(table.Name),
                    EngineType.SynapseDw or EngineType.SynapseServerless => SynapseEngine.ExternalTable_GetName(table.Name, null),
                    _ => throw new SwitchExpressionException(database.Engine.Type)
                };
                AddValidationWorkItem(table, externalName);
            }
        }

        // Reached only after every item has been added. If the switch above throws, this flush
        // never runs.
        await context.WaitForIdleAsync();
        return ResultTuple.Success;

        void AddValidationWorkItem(TableReplicationConfig table, QualifiedName name)
        {
            var options = new LoaderOptions(table.GetDataValidation()) { TableName = name };
            var workItem = new WorkItem2 { Type = WorkItemType.DataValidationCompare };
            workItem.SetTargetId(table.GetRetryCount());
            workItem.Validation = options;
            context.EnqueueWorkItem(workItem);
        }
    }
}
