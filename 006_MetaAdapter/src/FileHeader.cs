/*
 * Reads a fixed 32-byte little-endian header from the reader's current position; only stamp and
 * kind are visible outside the class.
 */
using System.IO;

internal sealed class FileHeader
{
    private ushort signature;
    private ushort version;
    public uint stamp;
    private long length;
    private ushort blockSize;
    private ushort headerSize;
    private ushort count;
    internal ushort kind;

    public FileHeader()
    {
    }

    public void Read(BinaryReader reader)
    {
        signature = reader.ReadUInt16();
        version = reader.ReadUInt16();
        stamp = reader.ReadUInt32();
        // A four-byte unsigned value, widened into the long field.
        length = reader.ReadUInt32();
        blockSize = reader.ReadUInt16();
        headerSize = reader.ReadUInt16();
        count = reader.ReadUInt16();
        kind = reader.ReadUInt16();
        // The last twelve bytes are read and discarded, leaving the reader just past the header.
        reader.ReadBytes(4);
        reader.ReadUInt16();
        reader.ReadBytes(6);
    }
}
