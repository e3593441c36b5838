/*
 * Holds a binary header's record count and record size. Reading takes a 4-byte count, skips 16
 * bytes, then takes a 2-byte size; writing emits the count, 12 zero bytes and the stored size.
 */
using System.IO;

internal struct DbfHeader2
{
    uint _recordCount;
    ushort _recordSize;

    internal readonly uint GetRecordCount() => _recordCount;

    void SetRecordCount(uint recordCount) => _recordCount = recordCount;

    internal readonly ushort GetRecordSize() => _recordSize;

    void SetRecordSize(ushort recordSize) => _recordSize = recordSize;

    public void Read(BinaryReader reader)
    {
        SetRecordCount(reader.ReadUInt32());
        reader.ReadBytes(16);
        SetRecordSize(reader.ReadUInt16());
    }
    /// <summary>
    /// The count is derived by integer division of the current stream length by size, e.g. 1000
    /// bytes at size 30 gives 33, and a size of zero throws DivideByZeroException; the size written
    /// is the stored field, not this argument.
    /// </summary>
    public void Write(BinaryWriter writer, ushort size)
    {
        SetRecordCount((uint)(writer.BaseStream.Length / size));
        writer.Write(GetRecordCount());
        writer.BaseStream.Write(new byte[16], 0, 12);
        writer.Write(GetRecordSize());
    }
}
