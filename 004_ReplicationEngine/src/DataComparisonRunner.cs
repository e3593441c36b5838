/*
 * Prepares a data comparison by resetting progress totals and replaying earlier failures. It
 * reports every load or streaming exception, plus each compare exception for a table that has none
 * of those. It also switches off validation for tables whose comparison failed, then waits for the
 * queue to drain.
 */
using System.Linq;
using System.Threading.Tasks;
using ReplicationEngine.Options;
using ReplicationEngine.WorkItems;
using Util;
using Util.Extensions;

internal static class DataComparisonRunner {
    internal static async Task<ResultTuple> RunComparisonAsync(
        ReplicationTable[] tables, ExportOptions context) {
        foreach (ReplicationTable table in tables) {
            // A missing record count sets the total to 0.
            table.GetProgressCounters().GetResult().RecordsTotal = table.GetTableSettings().Records.GetValueOrDefault();
        }
        WorkItemState[] sourceRows = (await context.Source.ListWorkItemsAsync(
            new[] { WorkItemType.LoadTableData, WorkItemType.StreamDataIntoRemoteStorage })).ToArray();
        WorkItemState[] compareRows = (await context.Source.ListWorkItemsAsync(
            new[] { WorkItemType.CompareData })).ToArray();
        WorkItemState[] rexArray = sourceRows
            .Union(compareRows.Where(row => sourceRows.All(source => source.GetQualifiedName()?.EqualsSimple(row.GetQualifiedName()) == false)))
            .ToArray();
        context.Source.IncreaseMaximum(rexArray.Length);
        foreach (ReplicationTable table in tables) {
            if (table.GetDataValidation() is DataValidation.KeyOnly or DataValidation.RecordComparison) {
                if (compareRows.Any(exRec => exRec.GetQualifiedName()?.EqualsSimple(table.GetSourceName()) ?? false)) {
                    table.SetDataValidation(DataValidation.None);
                }
            }
        }
        rexArray.ForEach(context.OnExportItem);
        await context.DrainAsync();
        return ResultTuple.Success;
    }
}
