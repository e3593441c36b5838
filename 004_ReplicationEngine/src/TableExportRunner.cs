/*
 * Turns each replication table whose source database is marked for export into a TableSnapshot
 * wrapped in an ExportData work item and hands it to OnExportItem. After the loop it passes the
 * queued count to Source.Reinitialize and awaits DrainAsync before returning success.
 */
using System;
using Meta.FileStorage;
using Meta.Interfaces;
using MetaAdapter.Base.Model;
using ReplicationEngine.WorkItems;
using Util;

internal sealed class TableExportRunner
{
	public static async Task<ResultTuple> ExportTablesAsync(
		IDatabase[] Databases,
		IEnumerable<ReplicationTable> Tables,
		DateTime ExportTime,
		StorageTemperature StorageTemperature,
		ExportOptions Options
	) {
		int entityCount = 0;
		foreach (var entity in Tables)
		{
			// The first database with the same alias wins. If none matches, or the match is not an
			// IExportDatabase, the table is skipped without notice.
			var db = Databases.FirstOrDefault(d => d.Name.DatabaseAlias == entity.GetSourceName().DatabaseAlias) as IExportDatabase;
			if (db is not null && db.ShouldExport)
			{
				var columnsFromRecords = entity.GetNonComputedColumns().Select(c => (ColumnModel)c).ToArray();
				var columnsToRecords = entity.GetComputedColumns()
						.Select(c => (ColumnModel)c)
						.ToArray();
				var wi = new TableSnapshot(
					entity.GetTargetName(),
					columnsFromRecords,
					columnsToRecords,
					ExportTime,
					StorageTemperature,
					CreateStatistics(entity),
					entity.SourceWhereResolved
				);
				WorkItemState item = new WorkItemState();
				item.SetWorkItemType(WorkItemType.ExportData);
				item.SetExportDataInfo(wi);
				item.SetSourceSlice(entity.GetRunId());
				Options.OnExportItem(item);
				entityCount++;
			}
		}
		// This runs after the loop, so the count is final. It is called even with zero when
		// nothing qualified.
		Options.Source.Reinitialize(entityCount);
		await Options.DrainAsync();
		return ResultTuple.Success;
	}

	private static TransferStatistics CreateStatistics(ReplicationTable entity)
	{
		TransferStatistics statistics = new TransferStatistics();
		statistics.IdRunTable = entity.GetRunId();
		statistics.SourceTableName = entity.GetSourceName();
		statistics.BytesPerRecord = entity.GetTableSettings().BytesPerRecord;
		// A null RecordsRun becomes 0.
		statistics.RecordsTotal = entity.GetTableSettings().RecordsRun.GetValueOrDefault();
		return statistics;
	}
}
