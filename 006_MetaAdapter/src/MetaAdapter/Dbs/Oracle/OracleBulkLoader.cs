/*
 * Adapts OracleManagedBulkCopy to IBulkLoader. The constructor sets up one copier for the
 * settings' table and columns, WriteToServer pushes rows through it, and Dispose closes it and
 * then releases it.
 */
using Meta.Interfaces;
using Meta.Writer;
using System.Data;
namespace MetaAdapter.Dbs.Oracle;

/// <summary>
///   Bulk loader for Oracle without command-line utility.  Uses the C# API.
/// </summary>
public sealed class OracleBulkLoader : IBulkLoader
{
	private OracleManagedBulkCopy? loader;

	public OracleBulkLoader(OracleDatabase db, BulkLoaderSettings settings)
	{
		loader = new OracleManagedBulkCopy(db, settings.TableName, settings.TargetColumns)
		         {
			         BulkCopyTimeout = 0,
			         NotifyAfter = settings.NotifyAfter
		         };
		// The progress handler is attached only when a callback exists, and it passes on just the
		// row count.
		if (settings.Callback != null) loader.OracleRowsCopied += (rowsCopied) => settings.Callback(rowsCopied.RowsCopied);
	}
	public void Dispose()
	{
		Close();
		loader!.Dispose();
		// After Dispose the field is null, so any later member call throws NullReferenceException.
		loader = null;
	}
	public long? RecordsCopied => loader!.RecordsProcessed;
	public Task WriteToServer(IDataReader reader, CancellationToken cancellation)
	{
		// The copy runs synchronously, and the returned task is already complete.
		loader!.WriteToServer(reader, cancellation);
		return Task.CompletedTask;
	}
	public void Close()
	{
		loader!.Close();
	}
}
