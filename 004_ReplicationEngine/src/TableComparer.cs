/*
 * Keeps only tables with a nonzero validation setting and a target name, orders them by size, and
 * queues one compare item per table through Params.OnExportItem. Data-warehouse tables with
 * cut-off warm columns also get a second item under their external name. The local AddCompare
 * shares one item-building path for both cases.
 */
using Meta;
using Meta.Interfaces;
using ReplicationEngine.WorkItems;
using Util;

internal static class TableComparer
{
    // ──────────────────────────
    // data-validation-compare
    // ──────────────────────────

    internal static async Task<ResultTuple> CompareTablesAsync(IDatabase SourceDataBase,
                                                               ReplicationTable[] SourceTables,
                                                               ExportOptions Params)
    {
        void AddCompare(ReplicationTable Source, QualifiedName SourceTableName)
        {
            // Builds a spec from the table's validation setting, with SourceName set to the name
            // passed in.
            var TmpSourceTable = new ReplicationSpec(Source.GetDataValidation())
            {
                SourceName = SourceTableName
            };

            var Item = new WorkItemState();
            Item.SetWorkItemType(WorkItemType.DataValidationCompare);
            Item.SetSourceSlice(Source.GetRunId());
            Item.DataValidation = TmpSourceTable;

            Params.OnExportItem(Item);
        }

        foreach (var SourceTable in SourceTables
                                    .Where(t => t.GetDataValidation() != 0 && t.GetTargetName().HasContent())
                                    .OrderByDescending(t => t.GetTableSettings().Bytes)
                                    .ThenByDescending(t => t.GetTableSettings().Records))
        {
            AddCompare(SourceTable, SourceTable.GetSourceName());

            if (!SourceDataBase.Engine.IsDataWarehouse || !SourceTable.HasCutOffWarmColumns()) continue;

            // Engine types other than Snowflake, Synapse or Empty match no arm, so the switch
            // expression throws.
            var ExtName = SourceDataBase.Engine.Type switch
            {
                EngineType.Snowflake => Meta.Engines.SnowflakeEngine.GetExternalTableName(SourceTable.GetSourceName()),
                EngineType.Synapse or EngineType.Unknown =>
                    Meta.Engines.SynapseEngine.ExternalTable_GetName(SourceTable.GetSourceName())
            };

            AddCompare(SourceTable, ExtName);
        }

        // Success is returned only after every queued item has drained.
        await Params.DrainAsync();
        return ResultTuple.Success;
    }
}
