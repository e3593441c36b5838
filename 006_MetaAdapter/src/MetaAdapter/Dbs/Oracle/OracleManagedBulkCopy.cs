/*
 * Inserts rows from an IDataReader into one Oracle table using array-bound INSERT statements. The
 * constructor builds a fixed 1000-slot buffer and one reusable parameter per column. WriteToServer
 * copies each reader row into the buffers and sends each full buffer as one array execution. It
 * commits and reopens the transaction every 50000 rows and raises a progress callback. Reader
 * values are taken by position, so reader column order must match the columns array.
 */
using System.Data;
using Devart.Data.Oracle;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Data.Common;
using Meta.Extensions;
using Meta;
using Meta.Loader;
using Meta.Model;
using Util.Extensions;

namespace MetaAdapter.Dbs.Oracle;

public sealed class OracleManagedBulkCopy : IDisposable
{
    /// <summary>
    /// Rows buffered per array execution. COMMIT_SIZE is a multiple of it, so every commit falls
    /// right after a flush and covers all rows counted so far.
    /// </summary>
    private const int CHUNK_SIZE = 1000;
    private const int COMMIT_SIZE = 50000;

    private readonly OracleConnection conn;

    /// <summary>
    /// One buffer per column, indexed [column][row within chunk]. Slots past recordsInChunk may
    /// still hold values from an earlier chunk.
    /// </summary>
    private readonly object[][] data;
    private readonly string[] paramNames;
    private readonly OracleDbType[] oracleDbTypes;
    /// <summary>
    /// Rows filled in the current chunk, which is also the next free row index in every column
    /// buffer.
    /// </summary>
    private int recordsInChunk = 0;

    /// <summary>
    /// The progress callback fires when RecordsProcessed is a multiple of this value, so the
    /// default of 1 fires it on every row.
    /// </summary>
    public int NotifyAfter { get; set; } = 1;
    public int BulkCopyTimeout { get; set; } = 30;

    private readonly OracleDatabase db;
    private readonly QualifiedName tableName;
    private readonly LoaderColumnInfo[] columns;

    private readonly OracleParameter[] oracleParams;
    private readonly bool[] isVarString;
    private readonly bool[] isNotNull;

    public OracleManagedBulkCopy(OracleDatabase db,
        QualifiedName tableName,
        LoaderColumnInfo[] columns)
    {
        this.db = db;
        this.tableName = tableName;
        this.columns = columns;
        conn = db.OraManagedConnection;


        data = columns.Select(a => new object[CHUNK_SIZE]).ToArray();
        oracleDbTypes = columns.Select(a => OracleDatabase.OracleManagedNativeDataType(a.DataType.Type)).ToArray();
        // Positional bind names :0, :1, ... used both in the SQL text and by the parameters.
        paramNames = columns.Select((a, i) => $":{i}").ToArray();
        oracleParams = new OracleParameter[columns.Length];
        // Precomputed per column so WriteValue does no type lookups per row.
        isVarString = columns.Select(a => a.DataType.Type.IsTextVarWidth()).ToArray();
        isNotNull = columns.Select(a => a.NotNull).ToArray();
        InitializeParameters();
    }

    private void InitializeParameters()
    {
        for (int i = 0; i < columns.Length; i++)
        {
            LoaderColumnInfo columnInfo = columns[i];
            SimpleDataType type = columnInfo.DataType;

            // Parameters are built once and reused for every chunk; only their Value changes.
            OracleParameter param = new OracleParameter(paramNames[i], oracleDbTypes[i])
            {
                IsNullable = !columnInfo.NotNull
            };

            switch (type.Format)
            {
                case DataTypeSizeFormat.Precision:
                    if (type.Precision > 0)
                    {
                        param.Size = type.Precision;
                    }
                    break;
                case DataTypeSizeFormat.PrecisionScale:
                    // A DECIMAL with precision 76 leaves the parameter's precision and scale
                    // unset.
                    if (type is { Type: ColumnType.DECIMAL, Precision: 76 })
                    {
                        break;
                    }

                    // Scale is applied only when no precision is given. For example, precision 0
                    // with scale 2 sets Scale to 2, while precision 10 with scale 2 sets only
                    // Precision to 10.
                    if (type.Precision > 0)
                    {
                        param.Precision = (byte)type.Precision;
                    }
                    else if (type.Scale > 0)
                    {
                        param.Scale = (byte)type.Scale;
                    }

                    break;
            }

            oracleParams[i] = param;
        }
    }

    public Action<OracleRowsCopiedEventArgs>? OracleRowsCopied { get; set; }

    /// <summary>
    /// The whole load runs inside db transactions. Cancellation is checked once per row after that
    /// row is read, and it returns without sending the partly filled chunk.
    /// </summary>
    public void WriteToServer(IDataReader reader, CancellationToken cancellation)
    {
        string sql = GetSql();
        RecordsProcessed = 0L;
        recordsInChunk = 0;
        long commitCounter = 0;

        db.TransactionBegin();

        try
        {
            while (reader.Read())
            {
                if (cancellation.IsCancellationRequested)
                    return;

                for (int i = 0; i < columns.Length; i++)
                    WriteValue(i, reader.GetValue(i));

                RecordsProcessed++;
                recordsInChunk++;
                commitCounter++;

                // A full chunk is sent before the commit check below, so the commit includes it.
                if (recordsInChunk == CHUNK_SIZE) FlushAsync(sql);

                // Example: at row 50000 the 50th chunk has just been flushed; the transaction is
                // then committed and a new one begun for the following rows.
                if (commitCounter == COMMIT_SIZE)
                {
                    db.TransactionCommit();
                    db.TransactionBegin();
                    commitCounter = 0;
                }

                if (RecordsProcessed % NotifyAfter == 0)
                    OracleRowsCopied?.Invoke(new OracleRowsCopiedEventArgs(RecordsProcessed));
            }

            // Sends the last partial chunk; for example, 2500 rows leave 500 to send here.
            if (recordsInChunk > 0)
                FlushAsync(sql);
        }
        finally
        {
            // Runs on success, exception or cancellation. The final callback reports the total
            // even when it is not a multiple of NotifyAfter.
            db.TransactionFinish();
            OracleRowsCopied?.Invoke(new OracleRowsCopiedEventArgs(RecordsProcessed));
        }
    }

    private void WriteValue(int fieldIndex, object value)
    {
        var dataArr = data[fieldIndex];

        // Oracle stores an empty string as NULL, so an empty value in a NOT NULL variable-width
        // text column is replaced by a single space to keep the insert valid.
        if (isVarString[fieldIndex] && isNotNull[fieldIndex])
        {
            dataArr[recordsInChunk] = value is "" ? " " : value;
        }
        else
        {
            // Interval values arrive as a month count or a TimeSpan and become Devart interval
            // types. For example, 30 months gives floor(2.5) = 2 years and 30 % 12 = 6 months.
            dataArr[recordsInChunk] = value.IsDbNull()
                ? value
                : columns[fieldIndex].DataType.Type switch
                {
                    ColumnType.INTERVAL_YEAR_MONTH => new OracleIntervalYM(
                        Convert.ToInt32(Math.Floor(Convert.ToDouble(value) / 12)),
                        Convert.ToInt32(Convert.ToInt64(value) % 12)),
                    ColumnType.INTERVAL_DAY_SECOND => new OracleIntervalDS((TimeSpan)value),
                    _ => value
                };
        }
    }

    private void FlushAsync(string sql)
    {
        using var cmd = new OracleCommand(sql, conn);
        cmd.CommandTimeout = BulkCopyTimeout;
        cmd.Transaction = (OracleTransaction)db.Transaction;
        for (int i = 0; i < columns.Length; i++)
        {
            // Copies exactly recordsInChunk entries, so stale slots are not sent and each array
            // length matches the execution count.
            object[] chunk = new object[recordsInChunk];
            Array.Copy(data[i], 0, chunk, 0, recordsInChunk);

            OracleParameter param = oracleParams[i];

            param.Value = chunk;
            cmd.Parameters.Add(param);
        }

        // Runs the INSERT once for each array element, in a single call.
        cmd.ExecuteArray(recordsInChunk);
        recordsInChunk = 0;
        // Detaching the shared parameters lets the next chunk's command add them again. Nulling
        // their values drops the references to the chunk arrays.
        cmd.Parameters.Clear();

        oracleParams.ForEach(a => a.Value = null);
    }

    private string GetSql()
    {
        // Both the column names and the table name pass through db.Expanded before they go into
        // the SQL text.
        string columns = string.Join(", ", this.columns.Select(x => db.Expanded(x.Name)));
        string values = string.Join(", ", this.columns.Select((_, i) => paramNames[i]));

        return
            $"INSERT INTO {db.Expanded(tableName)} ({columns}) VALUES ({values})";
    }

    public long RecordsProcessed { get; private set; }

    /// <summary>
    /// Only detaches the progress callback; the connection comes from db and is not closed here.
    /// </summary>
    public void Close()
    {
        OracleRowsCopied = null;
    }

    public void Dispose()
    {
        Close();
    }
}
