/*
 * Adapts the ODBC Vertica bulk copy to the bulk-loader interface. The constructor builds an
 * OdbcVerticaBulkCopy from the settings' table, target columns, slice and notify interval, and
 * forwards its progress to the settings callback. WriteToServer, RecordsCopied and Close delegate
 * to it, and Dispose closes it and drops the reference.
 */
using System.Data;
using System.Threading;
using System.Threading.Tasks;
using Meta;
using Meta.Writer;
using MetaAdapter.Dbs.Vertica;
using Util;

namespace MetaAdapter.Dbs.VerticaOdbc
{
	/// <inheritdoc />
	public sealed class VerticaOdbcBulkLoader : IBulkLoader
	{
		/// <summary>
		/// Initializes a new instance of the VerticaOdbcBulkLoader class.
		/// </summary>
		public VerticaOdbcBulkLoader(VerticaOdbcDatabase db, BulkLoaderSettings settings)
		{
			loader = new OdbcVerticaBulkCopy(db, settings.TableName, settings.TargetColumns, settings.Slice, settings.NotifyAfter);
			if (settings.Callback != null)
				loader.VerticaRowsCopied += a => settings.Callback.Invoke(a.RowsCopied);
		}

		/// <inheritdoc />
		public void Dispose()
		{
			Close();
			// After Dispose the reference is null, so any later member call throws
			// NullReferenceException.
			loader = null;
		}

		/// <inheritdoc />
		public long? RecordsCopied => loader.TotalAccepted;

		/// <inheritdoc />
		public Task WriteToServer(IDataReader reader, CancellationToken cancellation)
		{
			return loader.WriteToServerAsync(reader, cancellation);
		}

		/// <inheritdoc />
		public void Close()
		{
			loader.Close();
		}

		private OdbcVerticaBulkCopy loader;
	}
}
