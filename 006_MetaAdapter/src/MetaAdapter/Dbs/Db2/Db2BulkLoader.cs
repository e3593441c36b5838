/*
 * Wraps DB2BulkCopy to copy rows from an IDataReader into one Db2 table, mapping source columns to
 * destination columns from the settings.
 */
using IBM.Data.Db2;
using MetaAdapter.Dbs.Db2.Luw;
using Meta.Writer;
using System.Data;
using Util.Extensions;

namespace MetaAdapter.Dbs.Db2;

/// <summary>
/// Bulk copy a data stream into the Db2 luw database.
/// </summary>
public sealed class Db2BulkLoader : IBulkLoader
{
	private DB2BulkCopy? loader;
	
	public Db2BulkLoader(Db2LuwDatabase db, BulkLoaderSettings settings)
	{
		loader = new DB2BulkCopy(db.NativeConnection)
		{
			DestinationTableName = db.Expanded(settings.TableName),
			BulkCopyTimeout = 0,
			NotifyAfter = settings.NotifyAfter
		};
		settings.GetColumnNames().ForEach(mapping => loader.ColumnMappings.Add(mapping.sourcColumn, mapping.targetColumn));
		// The callback gets the running count every NotifyAfter rows; RecordsCopied is always
		// null, so this callback is the only progress report.
		if (settings.Callback != null)
			loader.DB2RowsCopied += (_, args) => settings.Callback((long) args.RowsCopied);
	}

	public void Dispose()
	{
		Close();
		// Once the field is set to null, any later call on this loader throws
		// NullReferenceException.
		loader!.Dispose();
		loader = null;
	}

	public long? RecordsCopied => null;

	public Task WriteToServer(IDataReader reader, CancellationToken cancellation)
	{
		loader!.WriteToServer(reader);
		return Task.CompletedTask;
	}

	public void Close()
	{
		loader!.Close();
	}
}
