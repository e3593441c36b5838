/*
 * Parses the fixed-layout binary header of legacy desktop database files from a BinaryReader. It
 * keeps sizes, offsets and flags in fields and discards the bytes between them. Read consumes
 * exactly 88 bytes in one fixed order, so the reader must sit at the start of the header, and it
 * is left just past the header block.
 */
#nullable enable

using System.Collections.Generic;
using System.IO;
using MetaAdapter.Dbs.Paradox.NativeParadox;

internal sealed class ParadoxFileHeader {
    public ushort fieldCount;
    public ushort keyLength;
    public byte fileType;
    public byte version;
    public uint dataOffset;
    private ushort reservedWord1;
    private ushort reservedWord2;
    private ushort reservedWord3;
    private ushort reservedWord4;
    public int recordLength;
    public int headerLength;
    public uint fileSize;
    public byte writeProtected;
    public byte encryption;
    private ushort reservedWord5;
    private byte reservedByte;
    private uint reservedInt1;
    private uint reservedInt2;
    private readonly List<ParadoxField> fields = new();

    /// <summary>
    /// Returns a new array built from the list, so callers cannot change the header's own list
    /// through it.
    /// </summary>
    public ParadoxField[] GetFields() {
        return fields.ToArray();
    }

    /// <summary>
    /// BinaryReader reads little-endian, and each discarded read only advances the position so
    /// later values land on their offsets; removing or resizing one shifts every value after it.
    /// </summary>
    public void Read(BinaryReader reader) {
        fieldCount = reader.ReadUInt16();
        keyLength = reader.ReadUInt16();
        fileType = reader.ReadByte();
        version = reader.ReadByte();
        dataOffset = reader.ReadUInt32();
        reservedWord1 = reader.ReadUInt16();
        reservedWord2 = reader.ReadUInt16();
        reservedWord3 = reader.ReadUInt16();
        reservedWord4 = reader.ReadUInt16();
        reader.ReadUInt16();
        reader.ReadByte();
        reader.ReadByte();
        reader.ReadInt32();
        reader.ReadUInt32();
        reader.ReadBytes(3);
        // Read as two bytes and widened to int. With 33 bytes consumed before it, this value sits
        // at offset 33, headerLength at 35 and fileSize at 37.
        recordLength = reader.ReadUInt16();
        headerLength = reader.ReadUInt16();
        fileSize = reader.ReadUInt32();
        writeProtected = reader.ReadByte();
        reader.ReadByte();
        reader.ReadBytes(2);
        reader.ReadByte();
        reader.ReadByte();
        reader.ReadByte();
        reader.ReadUInt32();
        reader.ReadUInt32();
        reader.ReadByte();
        encryption = reader.ReadByte();
        reservedWord5 = reader.ReadUInt16();
        reader.ReadByte();
        reservedByte = reader.ReadByte();
        reader.ReadBytes(2);
        reservedInt1 = reader.ReadUInt32();
        reservedInt2 = reader.ReadUInt32();
        reader.ReadByte();
        reader.ReadInt32();
        reader.ReadBytes(2);
        reader.ReadByte();
        reader.ReadBytes(5);
        reader.ReadByte();
        reader.ReadBytes(2);
    }
}
