/*
 * Hands ParadoxRecord a Paradox table's records one at a time from its data
 * blocks, which follow the header in the file. Each block is blockSize bytes: a 6-byte header (next
 * block, previous block, offset of the last record in the block) and then the records; a negative
 * last-record offset marks an empty block. Blocks are taken in file order. The record size is the
 * header's first word (ParadoxFileHeader.fieldCount). An encrypted table's blocks are decoded through
 * BlockScrambler, whose stand-in refuses them.
 */
using System.IO;

namespace MetaAdapter.Dbs.Paradox.NativeParadox;

internal sealed class RecordBlockReader(int blockSize, ParadoxBase paradoxBase)
{
    private byte[] block;
    private int recordsInBlock;
    private int nextRecord;

    private int RecordSize => paradoxBase.GetHeader().fieldCount;

    internal bool NeedsMoreData() => block == null || nextRecord >= recordsInBlock;

    /// <summary>Reads the next block; the end of the file before a full record throws.</summary>
    internal void ReadBlock(BinaryReader br)
    {
        block = br.ReadBytes(blockSize);
        if (block.Length < blockSize)
            throw new EndOfStreamException();
        if (paradoxBase.IsEncrypted())
            block = BlockScrambler.TransformBuffer(block, paradoxBase.GetEncryptionKey(), blockSize);
        var lastRecordOffset = BitConverter.ToInt16(block, 4);
        recordsInBlock = lastRecordOffset < 0 ? 0 : Math.Min(lastRecordOffset / RecordSize + 1, (blockSize - 6) / RecordSize);
        nextRecord = 0;
    }

    internal byte[] GetRecordBytes()
    {
        var bytes = new byte[RecordSize];
        Array.Copy(block, 6 + nextRecord * RecordSize, bytes, 0, RecordSize);
        nextRecord++;
        return bytes;
    }
}
