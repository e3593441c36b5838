/*
 * Prepares the target database before data is imported. It first clears Google Cloud Storage state
 * and then awaits setup of all importers with the export's cancellation token. After that it
 * starts the conversion with empty table definitions. Tables that are null or have a null or empty
 * name are skipped.
 */
using System.Linq;
using System.Threading.Tasks;
using Meta;
using Meta.Interfaces;
using MetaAdapter.Base.Import;
using MetaAdapter.Storage.Google;
using Util;

public static class DatabaseImporter
{
	public static async Task<ResultTuple> ImportAsync(IDatabase db, ReplicationTable[] tables, ExportOptions diffs)
	{
		GoogleCloudStorage.Cleanup();
		await IDataImporter.SetupAll(db, diffs.CancellationToken);
		await db.ConversionStart((from a in tables
			where a != null && !a.GetTargetName().IsNullOrEmpty()
			select CreateTable(a)).ToArray());
		return ResultTuple.Success;

		Meta.Model.Table CreateTable(ReplicationTable table)
		{
			Meta.Model.Table result = db.NewTable(table.GetTargetName());
			result.Comment = table.GetExtraDdl();
			result.AddColumn(table.GetComputedColumns());
			return result;
		}
	}
}
