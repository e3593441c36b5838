/*
 * Wraps SqlBulkCopy to stream rows from a data reader into the table named by BulkLoaderSettings,
 * taking the column mappings and an optional progress callback from those settings. The
 * constructor chooses copy options by checking the target for identity columns. WriteToServer runs
 * the asynchronous copy, and Close or Dispose ends it; Dispose also drops the copy object.
 */
using System;
using System.Threading.Tasks;
using Meta.Writer;
using Microsoft.Data.SqlClient;
using Util;
using Util.Extensions;

namespace MetaAdapter.Dbs.SqlServer;

/// <summary>
/// An object used to perform bulk loads to Microsoft SQL Server databases.
/// </summary>
public sealed class SqlServerBulkLoader : IBulkLoader
{
	private SqlBulkCopy? _loader;

	/// <summary>
	/// Constructor.
	/// </summary>
	public SqlServerBulkLoader(SqlDatabase db, BulkLoaderSettings settings, bool isDataWarehouse = false)
	{
		// For warehouse targets, the database's transaction is finished before the copy object
		// captures db.Transaction.
		if (isDataWarehouse)
			db.TransactionFinish();
		var opts = SetOptions(db, settings.TableName, isDataWarehouse);
		// A BulkCopyTimeout of 0 lets the copy run without a time limit, and streaming reads the
		// source reader row by row instead of buffering it.
		_loader = new SqlBulkCopy(db.NativeConnection, opts, (SqlTransaction?)db.Transaction)
		{
			DestinationTableName = db.Expanded(settings.TableName),
			BulkCopyTimeout = 0,
			EnableStreaming = true,
			NotifyAfter = settings.NotifyAfter,
			BatchSize = settings.BatchSize
		};
		// Each pair maps a source column (first item) to a destination column (second item).
		settings.GetColumnNames().ForEach(x => _loader.ColumnMappings.Add(x.Item1, x.Item2));
		if (settings.Callback != null)
			_loader.SqlRowsCopied += (_, a) => settings.Callback(a.RowsCopied);
	}

	/// <summary>
	/// Clean up resources.
	/// </summary>
	public void Dispose()
	{
		Close();
		_loader = null;
	}

	/// <summary>
	/// Returns the number of records copied as of this snapshot.
	/// </summary>
	public long? RecordsCopied => _loader.RowsCopied64;

	private static SqlBulkCopyOptions SetOptions(SqlDatabase db, Meta.QualifiedName tableName, bool isDataWarehouse)
	{
		// Source identity values and nulls are kept as given, and each batch runs in its own
		// internal transaction when the database has no open transaction.
		var result = SqlBulkCopyOptions.KeepIdentity | SqlBulkCopyOptions.KeepNulls;
		if (db.Transaction == null)
			result |= SqlBulkCopyOptions.UseInternalTransaction;
		var idCount = 0;
		if (!isDataWarehouse)
		{
			try
			{
				var sql = "select count(*) from sys.identity_columns where " +
				          tableName.SqlCondition(db.Engine, "object_schema_name(object_id)", "object_name(object_id)");
				// A null scalar or a failed query leaves the count at 0.
				idCount = db.ExecuteScalarSafe(sql, 0).Item2.ToNullableInteger() ?? 0;
			}
			catch (Exception e)
			{
				Helper.DebugLog(e);
			}
		}

		// A table lock is taken only when no identity column was found, which includes warehouse
		// targets, where the lookup is skipped; a table with one identity column gets no lock.
		if (idCount == 0)
			result |= SqlBulkCopyOptions.TableLock;
		return result;
	}

	/// <summary>
	/// Write rows from the given reader to the load table.
	/// </summary>
	/// <param name="reader">A DbDataReader, or any object that descends from DbDataReader.</param>
	/// <param name="cancellation">Token used to cancel the operation.</param>
	public Task WriteToServer(System.Data.IDataReader reader, System.Threading.CancellationToken cancellation)
	{
		return _loader.WriteToServerAsync(reader, cancellation);
	}

	/// <summary>
	/// Close the loader. This also flushes all uploaded rows to the table.
	/// </summary>
	public void Close()
	{
		try
		{
			// Errors while closing are swallowed, and after Dispose the null field makes this a
			// no-op.
			_loader?.Close();
		}
		catch
		{
			// ignore
		}
	}
}
