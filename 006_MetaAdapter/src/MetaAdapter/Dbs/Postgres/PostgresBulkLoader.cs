/*
 * Streams rows from an IDataReader into one PostgreSQL table through Npgsql's binary COPY
 * importer. The constructor builds the COPY statement once from the target table and column list,
 * and WriteToServer reuses it every time it opens a new importer. Each cell is converted according
 * to its mapped column type into a matching NpgsqlDbType. Text loses its NUL characters, and text
 * that fails to encode is retried as UTF-8 bytes. Every 100,000 rows the current importer is
 * completed and, if the database has an open transaction, that transaction is committed and a new
 * one begun. The connection and the transaction both belong to the PostgresDatabase passed in.
 */
using System.Data;
using System.Runtime.CompilerServices;
using System.Text;
using Npgsql;
using NpgsqlTypes;
using Meta;
using Meta.Interfaces;
using Meta.Loader;
using Meta.Writer;
using Util;
using Util.Extensions;

namespace MetaAdapter.Dbs.Postgres;
/// <summary>
/// Reader column i is always written to _columns[i], so the reader must return its columns in the
/// same order and number as TargetColumns.
/// </summary>
public sealed class PostgresBulkLoader : IBulkLoader
{
    private readonly PostgresDatabase _db;
    private readonly NpgsqlConnection _conn;
    private readonly EngineType _engineType;
    private readonly LoaderColumnInfo[] _columns;
    private readonly string _sql;
    /// <summary>
    /// Running total across all batches and calls, exposed through RecordsCopied; it grows by one
    /// only after every column of a row has been written.
    /// </summary>
    private long _recordsProcessed;

    /// <summary>
    /// Used only in the EncoderFallbackException path, to turn a value's raw bytes back into text.
    /// </summary>
    private static readonly System.Text.Encoding _utf8Encoding = System.Text.Encoding.GetEncoding("UTF-8");

    public PostgresBulkLoader(PostgresDatabase dbIn, BulkLoaderSettings settings)
    {
        _db = dbIn;
        _engineType = _db.Engine.Type;
        // The loader borrows the database's own connection instead of opening one, so the COPY
        // runs inside whatever transaction _db currently has open.
        _conn = (NpgsqlConnection)_db.NativeConnection;
        _columns = settings.TargetColumns;
        // The binary importer takes COPY in its binary format: COPY <table> (<a>, <b>) FROM STDIN (FORMAT BINARY).
        _sql = $"COPY {_db.Expanded(settings.TableName)} ({string.Join(", ", _columns.Select(c => _db.Expanded(c.Name)))}) FROM STDIN (FORMAT BINARY)";
    }

    public long? RecordsCopied => _recordsProcessed;

    /// <summary>
    /// Runs synchronously and returns an already completed task; rows are read until the reader is
    /// exhausted or cancellation is seen at a batch boundary.
    /// </summary>
    public Task WriteToServer(IDataReader reader, CancellationToken cancellation)
    {
        //Commit and restart the import every 100k rows.
        NpgsqlBinaryImporter? writer;
        var count = 0;
        
        writer = _conn.BeginBinaryImport(_sql);
        try
        {
            while (reader.Read())
            {
                // Trace: rows 1 to 100,000 go to the first importer. On the 100,001st read, count
                // becomes 100,001, the batch is closed and count resets to 0. That row is then
                // written without being counted, so every later batch holds 100,001 rows.
                if (++count > 100000)
                {
                    // Cancellation is only checked here, so a request is noticed at most once per
                    // 100,000 rows. The row just read is dropped, and the batch already written is
                    // completed and committed after the loop.
                    if (cancellation.IsCancellationRequested)
                    {
                        break; // stop copying data to the server
                    }
                    count = 0;
                    // Complete must come before Dispose, because Npgsql cancels a COPY whose
                    // importer is disposed without being completed.
                    writer.Complete();
                    writer.Dispose();
                    // A commit happens only when a transaction is open; without one, each
                    // completed COPY stands on its own.
                    if (_db.Transaction != null)
                    {
                        _db.TransactionCommit();
                        _db.TransactionBegin();
                    }
                    // The new importer reuses the same statement, so every batch targets the same
                    // table and column order.
                    writer = _conn.BeginBinaryImport(_sql);
                }

                writer.StartRow();

                for (var col = 0; col < _columns.Length; col++)
                {
                    var columnDataType = _columns[col].DataType;
                    object? value;
                    try
                    {
                        value = reader.GetValue(col);
                    }
                    catch (Exception)
                    {
                        // If reading the cell throws, a NOT NULL column gets its type's
                        // default-not-null expression for this engine and any other column gets
                        // null, so one unreadable cell does not stop the row.
                        value = _columns[col].NotNull ? columnDataType.DefaultNotNullExpression(_engineType) : null;
                    }

                    // Both a C# null and DBNull become a COPY null, including a null substituted
                    // just above.
                    if (value == null || value is DBNull)
                    {
                        writer.WriteNull();
                        continue;
                    }

                    try
                    {
                        switch (columnDataType.Type)
                        {
                            case ColumnType.BIT:
                            {
                                // A bool maps to 1 or 0 and anything else goes through
                                // Convert.ToInt32; only zero versus non-zero matters, so 5 becomes
                                // one set bit.
                                var iVal = value is bool b ? b ? 1 : 0 : Convert.ToInt32(value);
                                var bitArray = new System.Collections.BitArray(1) { [0] = iVal != 0 };
                                writer.Write(bitArray, NpgsqlDbType.Bit);
                                break;
                            }
                            case ColumnType.I2:
                                writer.Write(Convert.ToInt16(value), NpgsqlDbType.Smallint);
                                break;
                            case ColumnType.I4:
                                writer.Write(Convert.ToInt32(value), NpgsqlDbType.Integer);
                                break;
                            case ColumnType.I8:
                                writer.Write(Convert.ToInt64(value), NpgsqlDbType.Bigint);
                                break;
                            case ColumnType.FLOAT:
                                writer.Write(Convert.ToDouble(value), NpgsqlDbType.Real);
                                break;
                            case ColumnType.FLOAT_binprecision:
                                // A precision below 25 gives real, and anything else, including -1
                                // for an unspecified precision, gives double: precision 24 gives
                                // Real, 53 gives Double.
                                writer.Write(Convert.ToDouble(value),
                                    columnDataType.Precision is < 25 and not -1 ? NpgsqlDbType.Real : NpgsqlDbType.Double);
                                break;
                            case ColumnType.DOUBLE:
                                writer.Write(Convert.ToDouble(value), NpgsqlDbType.Double);
                                break;
                            case ColumnType.DECIMAL:
                                writer.Write(Convert.ToDecimal(value), NpgsqlDbType.Numeric);
                                break;
                            case ColumnType.MONEY_FRAC4:
                            case ColumnType.MONEY_FRAC2:
                                //Convert money value to Decimal
                                var moneyVal = Convert.ToDecimal(value);
                                //Write decimal value as the money type.
                                writer.Write(moneyVal, NpgsqlDbType.Money);
                                break;
                            // A TimeSpan is written as is; a DateTime keeps only hours, minutes
                            // and seconds, so 14:05:09.750 becomes 14:05:09.
                            case ColumnType.TIME:
                                if (value is TimeSpan ts)
                                {
                                    writer.Write(ts, NpgsqlDbType.Time);
                                    break;
                                }

                                if (value is DateTime dt)
                                {
                                    writer.Write(new TimeSpan(dt.Hour, dt.Minute, dt.Second), NpgsqlDbType.Time);
                                    break;
                                }

                                break;

                            case ColumnType.DATE:
                                WriteTimestamp(writer, value, NpgsqlDbType.Date);
                                break;
                            case ColumnType.DATETIME:
                            case ColumnType.TIMESTAMP:
                                WriteTimestamp(writer, value, NpgsqlDbType.Timestamp);
                                break;
                            case ColumnType.TIMESTAMP_WITH_TZ:
                                WriteTimestamp(writer, value, NpgsqlDbType.TimestampTz);
                                break;
                            case ColumnType.GUID:
                                writer.Write(value.ToGuid());
                                break;
                            case ColumnType.CHAR:
                            case ColumnType.VARCHAR:
                            case ColumnType.NCHAR:
                            case ColumnType.NVARCHAR:
                            case ColumnType.TEXT:
                            case ColumnType.NTEXT:
                            case ColumnType.CITEXT:
                            case ColumnType.JSON:
                                // All text-like types, CITEXT and JSON included, are sent as
                                // varchar with NUL characters removed, since PostgreSQL text
                                // values cannot hold them.
                                writer.Write(Convert.ToString(value)?.Replace("\0", string.Empty), NpgsqlDbType.Varchar);
                                break;
                            case ColumnType.JSONB:
                                writer.Write(Convert.ToString(value)?.Replace("\0", string.Empty), NpgsqlDbType.Jsonb);
                                break;
                            case ColumnType.HSTORE_pg:
                                writer.Write(value, NpgsqlDbType.Hstore);
                                break;
                            case ColumnType.BOOLEAN:
                                writer.Write(Convert.ToBoolean(value), NpgsqlDbType.Boolean);
                                break;
                            case ColumnType.BLOB:
                                // Guid values go in their 16-byte ToByteArray layout, byte arrays
                                // go unchanged and strings go as text; any other runtime type
                                // throws.
                                switch (value)
                                {
                                    case Guid guid:
                                        writer.Write(guid.ToByteArray(), NpgsqlDbType.Bytea);
                                        break;
                                    case byte[] u:
                                        writer.Write(u, NpgsqlDbType.Bytea);
                                        break;
                                    case string xStr:
                                        writer.Write(xStr, NpgsqlDbType.Text);
                                        break;
                                    default:
                                        throw new SwitchExpressionException(value);
                                }
                                break;
                            case ColumnType.XML:
                                writer.Write(Convert.ToString(value)?.Replace("\0", string.Empty), NpgsqlDbType.Xml);
                                break;
                            case ColumnType.INTERVAL:
                                // The interval starts at zero. A TimeSpan is used directly, a
                                // number counts as seconds (90 gives 00:01:30), and a string
                                // counts only if it parses as a whole long. Anything else, or a
                                // conversion error, leaves zero.
                                var ts2 = TimeSpan.Zero;
                                try
                                {
                                    if (value is TimeSpan span1)
                                        ts2 = span1;
                                    else if (value.IsNumber())
                                        ts2 = TimeSpan.FromSeconds(Convert.ToDouble(value));
                                    else if (value is string sValue && long.TryParse(sValue, out var longValue))
                                        ts2 = TimeSpan.FromSeconds(longValue);
                                }
                                catch (Exception ex)
                                {
                                    Util.Helper.DebugLog(ex); //could not process value as TimeSpan, storing zero timespan
                                }

                                writer.Write(ts2, NpgsqlDbType.Interval);
                                break;
                            case ColumnType.OID_pg:
                                // A uint is used directly and byte arrays go through ToUInt32;
                                // otherwise Convert.ToUInt32 throws for negative values or values
                                // above the uint range.
                                var result = value is uint u32 ? u32 : value switch
                                {
                                    byte[] bytes => bytes.ToUInt32().Value,
                                    _ => Convert.ToUInt32(value)
                                };
                                writer.Write(result, NpgsqlDbType.Oid);
                                break;
                            case ColumnType.UserDefinedType:
                                // The only user-defined type handled is one named vector
                                // (case-insensitive), written from its string form; any other name
                                // throws with both the type and the name in the message.
                                switch (columnDataType.TypeName?.ToLowerInvariant())
                                {
                                    case "vector": // pgvector extension
                                        writer.Write(Convert.ToString(value), NpgsqlDbType.LTree);
                                        break;
                                    default:
                                        throw new SwitchExpressionException($"{columnDataType.Type}, {columnDataType.TypeName}");
                                }
                                break;
                            default:
                                // An unmapped column type throws, which leaves the loop through
                                // the finally block below.
                                throw new SwitchExpressionException(columnDataType.Type);
                        }
                    }
                    catch (EncoderFallbackException)
                    {
                        // Reached when a string value cannot be encoded. Text, JSON, JSONB and XML
                        // columns are retried from the value's raw bytes decoded as UTF-8, with
                        // null bytes giving an empty string; every other type rethrows.
                        switch (columnDataType.Type)
                        {
                            case ColumnType.CHAR:
                            case ColumnType.VARCHAR:
                            case ColumnType.NCHAR:
                            case ColumnType.NVARCHAR:
                            case ColumnType.TEXT:
                            case ColumnType.NTEXT:
                            case ColumnType.CITEXT:
                            case ColumnType.JSON:
                                writer.Write(_utf8Encoding.GetString(Util.Helper.AsBytes(value) ?? Array.Empty<byte>()), NpgsqlDbType.Varchar);
                                break;
                            case ColumnType.JSONB:
                                writer.Write(_utf8Encoding.GetString(Util.Helper.AsBytes(value) ?? Array.Empty<byte>()), NpgsqlDbType.Jsonb);
                                break;
                            case ColumnType.XML:
                                writer.Write(_utf8Encoding.GetString(Util.Helper.AsBytes(value) ?? Array.Empty<byte>()), NpgsqlDbType.Xml);
                                break;
                            default:
                                throw;
                        }
                    }
                }

                _recordsProcessed += 1;
            }
            // Marks the last batch as successful, including one cut short by cancellation.
            writer.Complete();
        }
        finally
        {
            // Runs on normal exit and on exceptions alike: the importer is disposed and
            // TransactionCommit is called either way.
            writer.Dispose();
            _db.TransactionCommit();
        }

        return Task.CompletedTask;
    }

    /// <summary>
    /// DateTimeOffset and DateTime values are rebuilt from their tick count, with Kind Utc for
    /// timestamptz and Local otherwise, so the clock reading is kept and only the kind changes. For
    /// example, 10:00 +02:00 is written as 10:00 UTC for timestamptz. Other values go through
    /// Convert.ToDateTime.
    /// </summary>
    private static void WriteTimestamp(NpgsqlBinaryImporter writer, object? value, NpgsqlDbType npgsqlDbType)
    {
        switch (value)
        {
            case DateTimeOffset dtOffset:
                var tsTemp = npgsqlDbType == NpgsqlDbType.TimestampTz
                    ? new DateTime(dtOffset.Ticks, DateTimeKind.Utc)
                    : new DateTime(dtOffset.Ticks, DateTimeKind.Local);
                writer.Write(tsTemp, npgsqlDbType);
                break;
            case DateTime tsVal:
                tsTemp = npgsqlDbType == NpgsqlDbType.TimestampTz
                    ? new DateTime(tsVal.Ticks, DateTimeKind.Utc)
                    : new DateTime(tsVal.Ticks, DateTimeKind.Local);
                writer.Write(tsTemp, npgsqlDbType);
                break;
            default:
                writer.Write(Convert.ToDateTime(value), npgsqlDbType);
                break;
        }
    }

    /// <summary>
    /// Nothing to release here, since the connection belongs to the PostgresDatabase; Dispose
    /// leaves it open.
    /// </summary>
    public void Close()
    {
        //no-op
    }

    public void Dispose()
    {
        Close();
    }
}
