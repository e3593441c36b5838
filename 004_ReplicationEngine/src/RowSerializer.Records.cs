/*
 * The record framing that SerializeRecord, SerializeDiff and ReadDiffRow use and no
 * file held. A record starts with its value count (7-bit encoded) and a presence bitmap, one bit a
 * value, set for each value that is not null; only the present values follow, each written by
 * WriteValue. The changed-column mask of a partial diff is a bitmap of the column count.
 */
using Meta;
using Util.Extensions;

public sealed partial class RowSerializer
{
    private static void WriteLengthPrefixedEnumerable(System.IO.BinaryWriter w, IReadOnlyList<object> values)
    {
        w.Write7BitEncodedInt(values.Count);
        var bitmap = new byte[(values.Count + 7) / 8];
        for (var i = 0; i < values.Count; i++)
        {
            if (!values[i].IsDbNull())
                bitmap[i / 8] |= (byte)(1 << (i % 8));
        }

        w.Write(bitmap);
    }

    /// <summary>
    /// Reads one record into the given array: absent values become DBNull.Value. The array must
    /// hold at least as many slots as the record has values.
    /// </summary>
    private static void DeserializeRecord(System.IO.BinaryReader r, ColumnType[] columns, object[] into)
    {
        var count = r.Read7BitEncodedInt();
        var bitmap = r.ReadBytes((count + 7) / 8);
        for (var i = 0; i < count; i++)
        {
            into[i] = (bitmap[i / 8] & (1 << (i % 8))) != 0
                ? DeserializeValue(r, columns[i])
                : DBNull.Value;
        }
    }

    private static void SerializeMask(System.IO.BinaryWriter w, bool[] mask)
    {
        var bitmap = new byte[(mask.Length + 7) / 8];
        for (var i = 0; i < mask.Length; i++)
        {
            if (mask[i])
                bitmap[i / 8] |= (byte)(1 << (i % 8));
        }

        w.Write(bitmap);
    }

    /// <summary>
    /// Fills the given mask in place, so an array a caller holds sees the new flags.
    /// </summary>
    private static void DeserializeMask(System.IO.BinaryReader r, bool[] mask)
    {
        var bitmap = r.ReadBytes((mask.Length + 7) / 8);
        for (var i = 0; i < mask.Length; i++)
            mask[i] = (bitmap[i / 8] & (1 << (i % 8))) != 0;
    }
}
