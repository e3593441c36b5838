/*
 * Converts a pair of table rows into a compact binary record for a diff file, and turns that
 * record back into values. Callers first load the source-side row into CurrentValues and the
 * target-side row into OtherValues, from readers, spans or an already decoded array. They may then
 * set the changed-column mask and call SerializeDiff, while ReadDiffRow reverses that layout for
 * the same mode and header. WriteValue and DeserializeValue must stay mirror images for each
 * column type, because values carry no type tags and are decoded only by the column types given to
 * the constructor. The writer, the reader, both streams and valueBuffer are reused for every row,
 * so calls on one instance must not overlap.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Runtime.CompilerServices;
using System.Text;

using Meta;

using Util;
using Util.Extensions;
using Helper = Util.Helper;

public sealed partial class RowSerializer : IDisposable
{
    /// <summary>
    /// Fixed at construction from the column-type array, and used as the length of every value
    /// array and mask.
    /// </summary>
    private readonly int columnCount;
    private readonly ColumnType[] ColumnMetadata;
    /// <summary>
    /// Changed-column mask, where true means the column takes part in a partial diff. SetColumnMask
    /// and DeserializeMask fill it in place, so the array returned by GetColumnMask stays the same
    /// object.
    /// </summary>
    private readonly bool[] columnModes;
    /// <summary>
    /// Per column, true when the column index was passed in the constructor's second argument. Such
    /// columns are always copied into sparse and presence records, whatever the mask says.
    /// </summary>
    private readonly bool[] columnIgnore;
    /// <summary>
    /// Scratch array that both Build methods overwrite and return, so its contents are valid only
    /// until the next Build call.
    /// </summary>
    private readonly object[] valueBuffer;
    /// <summary>
    /// Writes into payload, and disposing it also disposes payload, because leaveOpen is false.
    /// </summary>
    private readonly System.IO.BinaryWriter writer;
    /// <summary>
    /// Reads from ms, which ReadDiffRow refills with each row's bytes before decoding.
    /// </summary>
    private readonly System.IO.BinaryReader reader;
    private bool disposed;

    // Reusable streams: avoid per-row allocations
    private readonly MemoryStream payload = new(1024);
    private readonly MemoryStream ms = new();

    /// <summary>
    /// The order of the types in the first argument fixes the order of values in every record. The
    /// second argument lists indexes of columns that are always carried in partial diffs.
    /// </summary>
    public RowSerializer(ColumnType[] a, int[] b)
    {
        ArgumentNullException.ThrowIfNull(a, nameof(a));
        // A null list of indexes means no column is marked this way.
        b ??= [];
        columnCount = a.Length;
        ColumnMetadata = a;
        CurrentValues = new object[ColumnCount()];
        OtherValues = new object[ColumnCount()];
        columnModes = new bool[ColumnCount()];
        columnIgnore = new bool[ColumnCount()];
        foreach (var idx in b)
        {
            // An index outside 0 to column count minus one throws IndexOutOfRangeException, while
            // a repeated index only sets the same flag again.
            columnIgnore[idx] = true;
        }
        valueBuffer = new object[ColumnCount()];

        writer = new System.IO.BinaryWriter(payload, utf8Encoding, leaveOpen: false);
        reader = new System.IO.BinaryReader(ms, utf8Encoding, leaveOpen: false);
    }

    private static readonly UTF8Encoding utf8Encoding = new(encoderShouldEmitUTF8Identifier: false);

    public int ColumnCount() => columnCount;
    public ColumnType[] GetColumnTypes() => ColumnMetadata;
    /// <summary>
    /// Loaders replace this array with a new one instead of refilling it, so an array a caller
    /// obtained earlier keeps its old values.
    /// </summary>
    public object[] CurrentValues
    {
        get;
        private set;
    }
    public object[] OtherValues
    {
        get;
        private set;
    }
    public bool[] GetColumnMask() => columnModes;

    // Update diff mask from a boolean predicate
    public void SetColumnMask(ReadOnlySpan<bool> modes)
    {
        // Stores the negation of each input flag, so a per-column "values are equal" predicate
        // becomes a "changed" mask. For example, modes [true, false] gives the mask [false, true].
        // A span shorter than the column count throws.
        for (var i = 0; i < ColumnCount(); i++)
        {
            GetColumnMask()[i] = !modes[i];
        }
    }

    /// <summary>
    /// Both readers must already be positioned on a row. GetValues fills at most as many slots as
    /// the array has, so extra reader fields are dropped and missing ones stay null.
    /// </summary>
    public void LoadValues(IDataReader fromReader, IDataReader toReader)
    {
        CurrentValues = new object[ColumnCount()];
        OtherValues = new object[ColumnCount()];
        _ = fromReader.GetValues(CurrentValues);
        _ = toReader.GetValues(OtherValues);
    }
    /// <summary>
    /// CopyTo throws if a span has more elements than the column count, while a shorter span leaves
    /// the trailing slots null.
    /// </summary>
    public void LoadValues(Span<object> fromWhere, Span<object> toTarget)
    {
        CurrentValues = new object[ColumnCount()];
        OtherValues = new object[ColumnCount()];
        fromWhere.CopyTo(CurrentValues);
        toTarget.CopyTo(OtherValues);
    }

    public void LoadOtherValues(IDataReader fromReader)
    {
        OtherValues = new object[ColumnCount()];
        _ = fromReader.GetValues(OtherValues);
    }
    public void LoadCurrentValues(IDataReader fromReader)
    {
        CurrentValues = new object[ColumnCount()];
        _ = fromReader.GetValues(CurrentValues);
    }

    /// <summary>
    /// Places one decoded row on the side that matches the mode: the target side for Deleted, and
    /// the source side otherwise. When the last argument is false, the other side becomes an empty
    /// array. The data array must hold at least the column count of values, or Array.Copy throws.
    /// </summary>
    public void AssignValues(object[] data, ReplicationEngine.Diff.DiffMode mode, bool b)
    {
        if (mode == ReplicationEngine.Diff.DiffMode.Deleted)
        {
            //Info: On deleted, values are in the 'to' role
            OtherValues = new object[ColumnCount()];
            Array.Copy(data, OtherValues, ColumnCount());
            if (b == false)
            {
                CurrentValues = [];
            }
        }
        else
        {
            CurrentValues = new object[ColumnCount()];
            Array.Copy(data, CurrentValues, ColumnCount());
            if (b == false)
            {
                OtherValues = [];
            }
        }
    }

    /// <summary>
    /// A null array writes nothing at all, not even the prefix.
    /// </summary>
    private static void SerializeRecord(System.IO.BinaryWriter w, object[]? arr, ColumnType[] columns)
    {
        if (arr is null)
        {
            return;
        }

        // The prefix comes first so the reader can size the record before the typed values.
        WriteLengthPrefixedEnumerable(w, arr);
        for (var i = 0; i < arr.Length; i++)
        {
            // Values that IsDbNull reports on produce no bytes in the loop, so value bytes follow
            // only the present columns.
            if (arr[i].IsDbNull())
            {
                continue;
            }

            WriteValue(w, arr[i], columns[i]);
        }
    }

    /// <summary>
    /// Writes one value into the current record buffer.
    /// </summary>
    /// <param name="w">Record buffer writer.</param>
    /// <param name="value">Value to serialize.</param>
    /// <param name="kind">Column core type.</param>
    private static void WriteValue(System.IO.BinaryWriter w, object value, ColumnType kind)
    {
        switch (kind)
        {
            case ColumnType.UI1:
                w.Write(Convert.ToByte(value));
                return;
            case ColumnType.I1:
                w.Write(Convert.ToSByte(value));
                return;
            case ColumnType.I2:
            case ColumnType.YEAR:
                w.Write(Convert.ToInt16(value));
                return;
            case ColumnType.UI2:
                w.Write(Convert.ToUInt16(value));
                return;
            case ColumnType.I4:
            case ColumnType.I3:
                w.Write(Convert.ToInt32(value));
                return;
            case ColumnType.UI4:
                w.Write(Convert.ToUInt32(value));
                return;
            case ColumnType.I8:
                w.Write(Convert.ToInt64(value));
                return;
            case ColumnType.UI8:
                w.Write(Convert.ToUInt64(value));
                return;
            case ColumnType.FLOAT:
            case ColumnType.FLOAT_binprecision:
            case ColumnType.DOUBLE:
                w.Write(Convert.ToDouble(value));
                return;
            case ColumnType.DECIMAL:
            case ColumnType.MONEY_FRAC4:
                w.Write(Convert.ToDecimal(value));
                return;
            case ColumnType.DATETIME:
            case ColumnType.DATETIME2_mssql:
            case ColumnType.TIMESTAMP:
            case ColumnType.SMALLDATETIME_mssql:
            case ColumnType.DATE:
                {
                    // A DateTimeOffset is reduced to its UTC instant, and a TimeSpan becomes an
                    // offset from DateTime.MinValue, so time-of-day values fit this 8-byte slot.
                    var dt = value switch
                    {
                        DateTime d => d,
                        DateTimeOffset dto => dto.UtcDateTime,
                        TimeSpan ts => DateTime.MinValue.Add(ts),
                        _ => Convert.ToDateTime(value)
                    };

                    // ToBinary keeps the DateTime Kind together with the ticks, which lets
                    // FromBinary restore both.
                    var ticks = dt.ToBinary();
                    w.Write(ticks);
                    return;
                }
            case ColumnType.TIMESTAMP_WITH_TZ:
                {
                    // Strict split contract:
                    // [Local Wall-Clock DateTime ToBinary (Int64)][Offset.Ticks (Int64)]
                    if (value is DateTimeOffset dto)
                    {
                        // dto.DateTime is the wall-clock time with Kind Unspecified, and the
                        // offset goes separately in the second Int64, so the exact offset survives
                        // a round trip.
                        w.Write(dto.DateTime.ToBinary());
                        w.Write(dto.Offset.Ticks);
                        return;
                    }

                    if (value is TimeSpan ts)
                    {
                        // DateTime.MinValue anchor with zero offset.
                        var localWallClock = DateTime.MinValue + ts;
                        // For example, TimeSpan 1:30 becomes 54,000,000,000 ticks after MinValue,
                        // marked UTC, with an offset of 0 written next.
                        var utcAnchor = DateTime.SpecifyKind(localWallClock, DateTimeKind.Utc);
                        w.Write(utcAnchor.ToBinary());
                        w.Write(0L);
                        return;
                    }

                    {
                        // Any other value is converted to DateTime and stored with an offset of
                        // zero.
                        DateTime localWallClock = Convert.ToDateTime(value);
                        w.Write(localWallClock.ToBinary());
                        w.Write(0L);
                        return;
                    }
                }
            case ColumnType.TIMESPAN:
            case ColumnType.TIME:
            case ColumnType.INTERVAL:
                {
                    // A long is taken as raw ticks, and so is any other number, so 90 means 90
                    // ticks and not 90 seconds. A DateTime gives its full tick count, and anything
                    // else is parsed as an invariant TimeSpan string such as "01:30:00".
                    long ticks = value switch
                    {
                        long lng => lng,
                        TimeSpan ts => ts.Ticks,
                        _ when Helper.IsNumber(value) => Convert.ToInt64(value),
                        _ when value is DateTime dt => dt.Ticks,
                        _ => TimeSpan.Parse(value.ToString() ?? string.Empty, CultureInfo.InvariantCulture).Ticks
                    };
                    w.Write(ticks);
                    return;
                }
            case ColumnType.BOOLEAN:
            case ColumnType.BIT:
                {
                    // Non-bool values count as true when they are non-zero, so 2 is stored as
                    // true. BinaryWriter writes a bool as the byte 1 or 0.
                    bool b = value is bool vb ? vb : Convert.ToInt64(value) != 0;
                    w.Write(b);
                    return;
                }
            case ColumnType.BINARY:
            case ColumnType.VARBINARY:
            case ColumnType.VARBINARYMAX_mssql:
            case ColumnType.IMAGE_mssql:
            case ColumnType.BLOB:
            case ColumnType.TINYBLOB_mysql:
            case ColumnType.MEDIUMBLOB_mysql:
            case ColumnType.LONGBLOB_mysql:
            case ColumnType.TIMESTAMP_BIN:
            case ColumnType.GEOMETRY:
            case ColumnType.GEOGRAPHY:
                {
                    // A Guid becomes its 16 bytes. If Helper.AsBytes yields null, an empty array
                    // is written, with a length of 0.
                    byte[] data = value is byte[] raw
                        ? raw
                        : value is Guid g
                            ? g.ToByteArray()
                            : Helper.AsBytes(value) ?? [];
                    // Int32 length prefix followed by the raw bytes, which is the layout the
                    // binary case of DeserializeValue reads.
                    w.Write(data.Length);
                    w.Write(data);
                    return;
                }
            case ColumnType.GUID:
                {
                    // Written like binary data, with a length prefix before the Guid's 16 bytes.
                    byte[] data = Helper.ToGuid(value).ToByteArray();
                    w.Write(data.Length);
                    w.Write(data);
                    return;
                }
            case ColumnType.SET_mysql:
                {
                    // Set values are stored as a count followed by the member strings.
                    var items = new List<string>();
                    // A string is an IEnumerable of chars, so it is excluded here and stored as
                    // one member instead of one member per character.
                    if (value is IEnumerable enumerable && value is not string)
                    {
                        foreach (var item in enumerable)
                        {
                            items.Add(Convert.ToString(item, CultureInfo.InvariantCulture) ?? string.Empty);
                        }
                    }
                    else
                    {
                        items.Add(Convert.ToString(value, CultureInfo.InvariantCulture) ?? string.Empty);
                    }

                    // Member count first, then each member as a length-prefixed UTF-8 string.
                    w.Write(items.Count);
                    foreach (var item in items)
                    {
                        w.Write(item);
                    }
                    return;
                }
            case ColumnType.XML:
                w.Write(Convert.ToString(value) ?? string.Empty);
                return;
            case ColumnType.HIERARCHYID:
                {
                    // Stored as its text form, which DeserializeValue turns back into a value with
                    // SqlHierarchyId.Parse.
                    var val = value is Microsoft.SqlServer.Types.SqlHierarchyId id
                        ? id.ToString()
                        : $"{value}";
                    w.Write(val);
                    return;
                }
            default:
                {
                    w.Write(Convert.ToString(value) ?? string.Empty);
                    return;
                }
        }
    }

    /// <summary>
    /// Reads one typed value from a payload stream.
    /// </summary>
    /// <param name="r">Reader over one payload part.</param>
    /// <param name="valueType">Column core type.</param>
    /// <returns>Deserialized value object.</returns>
    private static object DeserializeValue(System.IO.BinaryReader r, ColumnType valueType)
    {
        // Any read or conversion failure is logged and then rethrown, because the stream position
        // can no longer be trusted for the columns that follow.
        try
        {
            switch (valueType)
            {
                case ColumnType.UI1:
                    return r.ReadByte();
                case ColumnType.I1:
                    return r.ReadSByte();
                case ColumnType.I2:
                case ColumnType.YEAR:
                    return r.ReadInt16();
                case ColumnType.UI2:
                    return r.ReadUInt16();
                case ColumnType.I4:
                case ColumnType.I3:
                    return r.ReadInt32();
                case ColumnType.UI4:
                    return r.ReadUInt32();
                case ColumnType.I8:
                    return r.ReadInt64();
                case ColumnType.UI8:
                    return r.ReadUInt64();
                case ColumnType.FLOAT:
                case ColumnType.FLOAT_binprecision:
                case ColumnType.DOUBLE:
                    return r.ReadDouble();
                case ColumnType.DECIMAL:
                case ColumnType.MONEY_FRAC4:
                    return r.ReadDecimal();
                case ColumnType.DATETIME:
                case ColumnType.DATETIME2_mssql:
                case ColumnType.TIMESTAMP:
                case ColumnType.SMALLDATETIME_mssql:
                case ColumnType.DATE:
                    return DateTime.FromBinary(r.ReadInt64());
                case ColumnType.TIMESTAMP_WITH_TZ:
                    {
                        // Strict split contract:
                        // Local wall-clock first, then the offset ticks.
                        var unspecified = DateTime.SpecifyKind(DateTime.FromBinary(r.ReadInt64()), DateTimeKind.Unspecified);
                        var offset = TimeSpan.FromTicks(r.ReadInt64());
                        // The wall clock is forced to Unspecified before this constructor runs. A
                        // Local-kind DateTime with an offset that differs from the machine's local
                        // offset would make this constructor throw.
                        return new DateTimeOffset(unspecified, offset);
                    }
                case ColumnType.TIMESPAN:
                case ColumnType.TIME:
                case ColumnType.INTERVAL:
                    return TimeSpan.FromTicks(r.ReadInt64());
                case ColumnType.BOOLEAN:
                case ColumnType.BIT:
                    // Only the byte 1 reads as true, which matches how BinaryWriter writes a bool.
                    return r.ReadByte() == 1;
                case ColumnType.BINARY:
                case ColumnType.VARBINARY:
                case ColumnType.VARBINARYMAX_mssql:
                case ColumnType.IMAGE_mssql:
                case ColumnType.BLOB:
                case ColumnType.TINYBLOB_mysql:
                case ColumnType.MEDIUMBLOB_mysql:
                case ColumnType.LONGBLOB_mysql:
                case ColumnType.TIMESTAMP_BIN:
                case ColumnType.GEOMETRY:
                case ColumnType.GEOGRAPHY:
                    {
                        // Binary columns come back as byte[] even when a Guid was written, because
                        // the Guid's bytes are not turned back into a Guid.
                        var len = r.ReadInt32();
                        return r.ReadBytes(len);
                    }
                case ColumnType.SET_mysql:
                    {
                        // Sets come back as string[], whatever collection type was written.
                        var items = new string[r.ReadInt32()];
                        for (var i = 0; i < items.Length; i++)
                        {
                            items[i] = r.ReadString();
                        }

                        return items;
                    }
                case ColumnType.GUID:
                    {
                        // The Guid constructor needs exactly 16 bytes; any other length throws and
                        // ends up in the catch below.
                        var len = r.ReadInt32();
                        return new Guid(r.ReadBytes(len));
                    }
                case ColumnType.HIERARCHYID:
                    return Microsoft.SqlServer.Types.SqlHierarchyId.Parse(r.ReadString());
                default:
                    return r.ReadString();
            }
        }
        catch (Exception ex)
        {
            Helper.DebugLog(ex, null, "Deserialize failed");
            throw;
        }
    }

    /// <summary>
    /// Decodes one record written by SerializeDiff with the same mode and header, reading the parts
    /// in the same order. For Added and Deleted, isTo false clears the other side, and isTo true
    /// leaves that side as it was.
    /// </summary>
    public void ReadDiffRow(Span<byte> data, ReplicationEngine.Diff.DiffMode mode, DiffFileHeader header, bool isTo)
    {
        // Reset stream
        ms.Position = 0;
        ms.SetLength(0);
        // The reader is bound to ms, so the row bytes are copied in and the position is rewound
        // before any part is read.
        ms.Write(data);
        ms.Position = 0;

        switch (mode)
        {
            case ReplicationEngine.Diff.DiffMode.Deleted:
                // Deleted: Data is in 'To' (OtherValues)
                OtherValues = new object[ColumnCount()];
                DeserializeRecord(reader, GetColumnTypes(), OtherValues);
                if (isTo == false)
                {
                    CurrentValues = [];
                }
                break;

            case ReplicationEngine.Diff.DiffMode.Added:
                // Added: Data is in 'From' (CurrentValues)
                CurrentValues = new object[ColumnCount()];
                DeserializeRecord(reader, GetColumnTypes(), CurrentValues);
                if (isTo == false)
                {
                    OtherValues = [];
                }
                break;

            case ReplicationEngine.Diff.DiffMode.Changed:
                // With whole rows, the record holds the source row and, if the header has target
                // data, the target row after it.
                if (header.HasWholeRows())
                {
                    // Case: Full Record
                    CurrentValues = new object[ColumnCount()];
                    DeserializeRecord(reader, GetColumnTypes(), CurrentValues);
                    if (header.HasTargetData())
                    {
                        OtherValues = new object[ColumnCount()];
                        DeserializeRecord(reader, GetColumnTypes(), OtherValues);
                    }
                    else
                    {
                        OtherValues = [];
                    }
                }
                else
                {
                    // Case: Partial Diff, preceded by the column mask
                    DeserializeMask(reader, GetColumnMask());

                    // The mask has already been read into the shared mask array, so the mask can
                    // be read back after this call.
                    CurrentValues = new object[ColumnCount()];
                    DeserializeRecord(reader, GetColumnTypes(), CurrentValues);

                    if (header.HasTargetData())
                    {
                        OtherValues = new object[ColumnCount()];
                        DeserializeRecord(reader, GetColumnTypes(), OtherValues);
                    }
                    else
                    {
                        OtherValues = [];
                    }
                }
                break;

            default:
                throw new SwitchExpressionException(mode);
        }
    }

    /// <summary>
    /// Builds the byte layout for one diff row from the loaded values, so LoadValues or
    /// AssignValues and, for partial diffs, the mask must be set first. Added writes the source
    /// row, Deleted writes the target row, and Changed writes one of three layouts chosen by the
    /// header.
    /// </summary>
    internal byte[] SerializeDiff(ReplicationEngine.Diff.DiffMode mode, DiffFileHeader header)
    {
        // Reset stream
        payload.Position = 0;
        payload.SetLength(0);
        switch (mode)
        {
            case ReplicationEngine.Diff.DiffMode.Added:
                SerializeRecord(writer, CurrentValues, ColumnMetadata);
                break;
            case ReplicationEngine.Diff.DiffMode.Deleted:
                SerializeRecord(writer, OtherValues, ColumnMetadata);
                break;
            case ReplicationEngine.Diff.DiffMode.Changed:
                // Both whole rows are stored when the header allows both.
                if (header.HasWholeRows() && header.HasTargetData())
                {
                    SerializeRecord(writer, CurrentValues, ColumnMetadata);
                    SerializeRecord(writer, OtherValues, ColumnMetadata);
                }
                else if (header.HasWholeRows())
                {
                    // Whole rows without target data write one record. In it the source values are
                    // used for ordinary columns and the target values for ignored columns.
                    SerializeRecord(writer, BuildSparseRecordFromMask(header), ColumnMetadata);
                }
                else
                {
                    // Partial diff layout: the mask, then the sparse source record, then, when
                    // there is target data, the target record.
                    SerializeMask(writer, GetColumnMask());
                    SerializeRecord(writer, BuildSparseRecordFromMask(header), ColumnMetadata);
                    if (header.HasTargetData())
                    {
                        SerializeRecord(writer, BuildPresenceRecord(), ColumnMetadata);
                    }
                }
                break;
            default:
                throw new SwitchExpressionException(mode);
        }
        // The returned array is separate from payload, so it stays valid after the next call
        // resets the stream.
        return payload.ToArrayEfficient();
    }

    /// <summary>
    /// Fills valueBuffer and returns it. An ignored column takes the source value when the header
    /// has target data and the target value otherwise. Any other column takes the source value when
    /// whole rows are used or its mask flag is set, and null otherwise. For example, mask [true,
    /// false, false] with ignore [false, false, true] and target data gives [cur0, null, cur2].
    /// </summary>
    private object[] BuildSparseRecordFromMask(DiffFileHeader header)
    {
        // Only send columns that are diffed. Others = null. Ignored columns are always included.
        for (var i = 0; i < ColumnCount(); i++)
        {
            valueBuffer[i] = columnIgnore[i]
                ? header.HasTargetData() ? CurrentValues[i] : OtherValues[i]
                : (header.HasWholeRows() || GetColumnMask()[i] ? CurrentValues[i] : null);
        }
        return valueBuffer;
    }

    /// <summary>
    /// Target-side counterpart of the sparse record, keeping target values for masked or ignored
    /// columns. With the example above it gives [oth0, null, oth2], which overwrites the sparse
    /// record in valueBuffer.
    /// </summary>
    private object[] BuildPresenceRecord()
    {
        for (var i = 0; i < ColumnCount(); i++)
        {
            valueBuffer[i] = columnIgnore[i] || GetColumnMask()[i] ? OtherValues[i] : null;
        }
        return valueBuffer;
    }

    /// <summary>
    /// Rough size estimate, not the length of the serialized record. Strings count characters,
    /// unknown types count 8 and nulls count 0, so [5, "abc", null, a 10-byte array] gives 4 + 3 +
    /// 0 + 10 = 17.
    /// </summary>
    public static int GetSizeInBytes(object[] a)
    {
        var c = 0;
        foreach (var value in a)
        {
            if (value is null)
            {
                continue;
            }

            var val = value switch
            {
                byte or sbyte or bool => 1,
                short or ushort or char => 2,
                int or uint or float => 4,
                long or ulong or double => 8,
                decimal => 16,
                DateTime => 8,
                string s => s.Length,
                byte[] v => v.Length,
                _ => 8
            };

            c += val;
        }
        return c;
    }

    /// <summary>
    /// The flag makes repeated calls do nothing.
    /// </summary>
    public void Dispose()
    {
        if (disposed)
        {
            return;
        }
        disposed = true;
        // The reader and writer were opened with leaveOpen false, so they already dispose their
        // streams, and disposing a MemoryStream again has no effect.
        reader.Dispose();
        writer.Dispose();
        ms.Dispose();
        payload.Dispose();
        GC.SuppressFinalize(this);
    }
}
