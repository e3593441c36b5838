/*
 * Streams rows from any IDataReader into a table in chunks. Each row is read, reshaped by
 * TransformValues and written to a CsvWriter; once the writer holds more than CHUNK_SIZE, the
 * subclass's FlushCsv sends that chunk and a fresh writer is created. The constructor first
 * rewrites every column's type through SanitizedDataType, so TransformValues and ColFormat only
 * see the collapsed types such as BLOB and TEXT. Subclasses supply the writer format and the send
 * step, and add rejected rows to TotalRejected.
 */
using System;
using System.Data;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Threading.Tasks;
using MetaAdapter.Dbs.Csv.NativeCsv;
using Meta;
using Meta.Extensions;
using Meta.Interfaces;
using Meta.Loader;
using Meta.Writer;
using Util;
using Util.Helpers;

namespace MetaAdapter.Dbs.Vertica;

public abstract class BaseVerticaBulkCopy : IDisposable
{
    /// <summary>
    /// Chunk threshold for the buffered length; the size check runs after each row, so a chunk can
    /// overshoot it by one row.
    /// </summary>
    protected const int CHUNK_SIZE = 4 * 1024 * 1024; //== 4194304
    protected const string RECORD_DELIMITER = "<!REC!>";
    protected static readonly string tempFolder = FileHelper.AppDirTemp;
    private readonly int _notifyAfter;
    private IDatabase _db;
    private readonly QualifiedName _tableName;
    private readonly LoaderColumnInfo[] _columns;
    private long totalAccepted;
    private long totalRejected;
    private Action<VerticaRowsCopiedEventArgs> verticaRowsCopied;

    public BaseVerticaBulkCopy(IDatabase db, QualifiedName tableName, LoaderColumnInfo[] columns, int notifyAfter)
    {
        this.db = db;
        _tableName = tableName;
        _notifyAfter = notifyAfter;
        _tableName = tableName;
        _columns = columns;
        // Assigns through each LoaderColumnInfo, so the caller's column objects are changed as
        // well.
        foreach (var c in columns)
        {
            c.DataType.Type = SanitizedDataType(c.DataType.Type);
        }
    }
    protected int notifyAfter => _notifyAfter;
    protected IDatabase db { get => _db; set => _db = value; }
    protected QualifiedName tableName => _tableName;
    protected LoaderColumnInfo[] columns => _columns;

    public long TotalAccepted { get => totalAccepted; protected set => totalAccepted = value; }
    public long TotalRejected { get => totalRejected; protected set => totalRejected = value; }

    // These are delegate callbacks.
    public Action<VerticaRowsCopiedEventArgs> VerticaRowsCopied { get => verticaRowsCopied; set => verticaRowsCopied = value; }

    public async Task WriteToServerAsync(IDataReader rdr, CancellationToken token)
    {
        long count = 0;
        var writer = CreateWriter(columns);

        // Cancellation is only checked between rows, and chunks already sent by FlushCsv are not
        // undone when it throws.
        while (rdr.Read())
        {
            if (token.IsCancellationRequested)
            {
                await writer.DisposeAsync();
                throw new BulkLoaderException($"Bulk copy to {tableName} cancelled.");
            }

            var row = new object?[columns.Length];
            rdr.GetValues(row);
            TransformValues(columns, row);
            await writer.WriteRow(row, 0);

            count++;
            // The count spans all chunks, so with notifyAfter 1000 the callback receives 1000,
            // 2000 and so on; zero or less turns it off.
            if (notifyAfter > 0 && count % notifyAfter == 0)
            {
                VerticaRowsCopied?.Invoke(new VerticaRowsCopiedEventArgs(count));
            }

            if (writer.StreamLength > CHUNK_SIZE)
            {
                await FlushCsv(writer, columns);
                // The flushed writer is dropped and the next chunk starts in an empty one.
                writer = CreateWriter(columns);
            }
        }

        // Sends the last, partly filled chunk; this runs even when no rows were read.
        await FlushCsv(writer, columns);
    }
    protected abstract CsvWriter CreateWriter(LoaderColumnInfo[] loaderColumnInfos);

    protected abstract ValueTask FlushCsv(CsvWriter writer, LoaderColumnInfo[] columns);

    /// <summary>
    /// Rewrites values in place. Text has each quote doubled and nulls stay null, while BLOB values
    /// given as Guid or byte[] become PREFIX plus a hex string; any other BLOB value passes through
    /// unchanged.
    /// </summary>
    protected static void TransformValues(LoaderColumnInfo[] columns, object?[] values)
    {
        for (int i = 0; i < columns.Length; i++)
        {
            LoaderColumnInfo col = columns[i];
            var val = values[i];
            if (col.DataType.Type.IsText())
            {
                values[i] = val?.ToString()?.Replace(ColumnInfo.QUOTE, ColumnInfo.QUOTE_QUOTE);
            }
            if (col.DataType.Type == ColumnType.BLOB)
            {
                if (val is Guid v)
                {
                    values[i] = ColumnInfo.PREFIX + Util.Helper.AsBytesHexString(v.ToByteArray());
                }
                else if (val is byte[] b)
                {
                    values[i] = ColumnInfo.PREFIX + Util.Helper.AsBytesHexString(b);
                }
            }
        }
    }

    // Perform any special column data transformations to facilitate the bulk copy.
    protected static ColumnType SanitizedDataType(ColumnType type)
    {
        return type switch
        {
            ColumnType.BINARY => ColumnType.BLOB,
            ColumnType.VARBINARY => ColumnType.BLOB,
            ColumnType.BLOB => ColumnType.BLOB,
            ColumnType.CHAR => ColumnType.TEXT,
            ColumnType.VARCHAR => ColumnType.TEXT,
            ColumnType.TIMESTAMP => ColumnType.DATETIME,
            ColumnType.TIMESTAMP_WITH_TZ => ColumnType.DATETIME,
            ColumnType.FLOAT => ColumnType.DOUBLE,
            ColumnType.MONEY_FRAC2 => ColumnType.DECIMAL,
            _ => type,
        };
    }

    protected string ColFormat(LoaderColumnInfo c)
    {
        // Binary columns are listed with a cast through varchar, so the server turns the hex text
        // made by TransformValues into varbinary.
        return c.DataType.Type.IsBinaryOrBlob() ? db.Expanded(c.Name) + "::varchar::varbinary" : db.Expanded(c.Name);
    }

    public void Close()
    {
    }

    public void Dispose()
    {
        Close();
    }
}
