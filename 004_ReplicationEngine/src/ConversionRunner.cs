/*
 * Finishes a conversion by clearing cloud storage state, asking the database to finish with the
 * label and cancellation token, logging the message on failure, then cleaning up importers.
 */
using System;
using System.Threading.Tasks;
using Meta.Interfaces;
using MetaAdapter.Base.Import;
using MetaAdapter.Storage.Google;
using Util;

public static class ConversionRunner
{
	public static async Task <ResultTuple> FinishConversionAsync (IDatabase [] databases, IDatabase database, ReplicationOptions2 conversionInfo, ExportOptions reporter)
	{
		ResultTuple outcome = ResultTuple.Success;

		GoogleCloudStorage.Cleanup ();
		Result finish = await database.ConversionFinish (databases, conversionInfo.Label, reporter.CancellationToken);

		if (!finish)
			reporter.InfoLogger (null, finish.Message);

		// Importer cleanup runs even after a failed finish, and Success is returned either way.
		await IDataImporter.CleanupAll (database);

		return outcome;
	}

}
