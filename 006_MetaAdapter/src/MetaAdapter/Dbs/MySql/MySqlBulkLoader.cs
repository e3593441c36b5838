/*
 * Streams the rows of a reader into one MySQL/MariaDB table with MySqlConnector's
 * bulk copy (LOAD DATA LOCAL INFILE), on the database's own connection and transaction. Source
 * column i goes to target column i (the bulk copy quotes the names itself); the callback hears the running row count every NotifyAfter rows.
 */
using System.Data;
using Meta.Writer;

namespace MetaAdapter.Dbs.MySql;

public sealed class MySqlBulkLoader : IBulkLoader
{
    private readonly MySqlConnector.MySqlBulkCopy _copy;
    private long _rowsCopied;

    public MySqlBulkLoader(MySqlDatabase db, BulkLoaderSettings settings)
    {
        _copy = new MySqlConnector.MySqlBulkCopy(db.NativeConnection, db.Transaction as MySqlConnector.MySqlTransaction)
        {
            DestinationTableName = db.Expanded(settings.TableName),
            BulkCopyTimeout = 0,
            NotifyAfter = settings.NotifyAfter
        };
        for (var i = 0; i < settings.TargetColumns.Length; i++)
            _copy.ColumnMappings.Add(new MySqlConnector.MySqlBulkCopyColumnMapping(i, settings.TargetColumns[i].Name));
        _copy.MySqlRowsCopied += (_, e) =>
        {
            _rowsCopied = e.RowsCopied;
            settings.Callback?.Invoke(e.RowsCopied);
        };
    }

    public long? RecordsCopied => _rowsCopied;

    public async Task WriteToServer(IDataReader reader, CancellationToken cancellation)
    {
        var result = await _copy.WriteToServerAsync(reader, cancellation);
        _rowsCopied = result.RowsInserted;
    }

    public void Close()
    {
    }

    public void Dispose()
    {
    }
}
