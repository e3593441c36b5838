/*
 * The 512-byte header of a FoxPro FPT memo file, as DbfMemo reads and writes it:
 * the next free block (big-endian, bytes 0-3) and the block size (big-endian, bytes 6-7); the rest
 * stays zero.
 */
using System.Buffers.Binary;
using System.IO;

namespace MetaAdapter.Dbs.Dbf.NativeDbf;

internal struct FptMemoHeader
{
    internal uint NextFreeBlock;
    internal ushort BlockSize;

    public void Read(BinaryReader reader)
    {
        NextFreeBlock = BinaryPrimitives.ReverseEndianness(reader.ReadUInt32());
        reader.ReadUInt16();
        BlockSize = BinaryPrimitives.ReverseEndianness(reader.ReadUInt16());
    }

    /// <summary>The next free block is the one after the blocks the stream holds now.</summary>
    public void Write(BinaryWriter writer, ushort blockSize)
    {
        BlockSize = blockSize;
        NextFreeBlock = (uint)((writer.BaseStream.Length + blockSize - 1) / blockSize);
        writer.Write(BinaryPrimitives.ReverseEndianness(NextFreeBlock));
        writer.Write((ushort)0);
        writer.Write(BinaryPrimitives.ReverseEndianness(blockSize));
    }
}
