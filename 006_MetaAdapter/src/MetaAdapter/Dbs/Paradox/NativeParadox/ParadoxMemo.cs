/*
 * Reads blob and memo data for a Paradox table from its separate memo file. ResolveBlock reads the
 * 10-byte reference at the end of a record field. It either returns data stored inline in the
 * field or seeks to the referenced block. Every read goes through ReadBytes, which reads plainly
 * or, when the owning table has a nonzero key, decodes whole 256-byte aligned blocks with
 * BlockScrambler.
 */
using System.Diagnostics.CodeAnalysis;
using System.Text;

namespace MetaAdapter.Dbs.Paradox.NativeParadox;

public class ParadoxMemo : IDisposable
{
    private ushort BlockSize;
    private readonly FileStream fileStream;
    private readonly BinaryReader reader;
    private readonly ParadoxBase _pxFile;

    internal ParadoxMemo(string fileName, ParadoxBase file)
    {
        _pxFile = file;

        // FileShare.ReadWrite allows opening the memo while another process has it open for
        // writing.
        fileStream = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
        // The block size defaults to 512; the reads below do not use it.
        SetBlockSize(512);

        reader = new BinaryReader(fileStream, Encoding.ASCII);
    }

    internal ushort GetBlockSize() => BlockSize;

    internal void SetBlockSize(ushort blockSize) => BlockSize = blockSize;

    public long Position
    {
        get => fileStream.Position;
        set => fileStream.Seek(value, SeekOrigin.Begin);
    }

    public void Dispose()
    {
        fileStream?.Dispose();
    }

    public byte[] ReadBytes(uint length)
    {
        return !_pxFile.IsEncrypted() ? ReadBlocks(length) : ReadCryptedBlocks(length);
    }


    private byte[] ReadBlocks(uint length)
    {
        var buf = new byte[length];
        reader.Read(buf, 0, (int)length);
        return buf;
    }

    private byte[] ReadCryptedBlocks(uint length)
    {
        // Example: Position 4660 (0x1234) and length 100 give aligned offset 4608, a 52-byte
        // lead-in and 152 bytes rounded up to 256. Those 256 bytes are decoded together and bytes
        // 52 to 151 are returned; the stream is left just past the returned bytes.
        long alignedOffset = Position & 0xFFFFFF00;
        long alignedDiff = Position & 0xFF;
        long alignedLength = length + alignedDiff;
        if ((alignedLength & 0xFF) != 0)
            alignedLength = (alignedLength + 255) & 0xFFFFFF00;

        Position = alignedOffset;
        byte[] buf = ReadBlocks((uint)alignedLength);
        if (buf.Length != alignedLength)
            throw new Exception(
                $"Error while reading Crypted Data: could not read {alignedLength} in memo file");

        byte[] cbuf = BlockScrambler.TransformBuffer(buf, _pxFile.GetEncryptionKey(), alignedLength);
        var buffer = new byte[length];
        Array.Copy(cbuf, alignedDiff, buffer, 0, length);
        Position = alignedOffset + alignedDiff + length;
        return buffer;
    }

    internal byte[] ResolveBlock(byte[] buf, int len, int remainder)
    {
        // The reference is a 4-byte memo id followed by a 4-byte total length. The id's low byte
        // is an index and the remaining bits give the block's file offset.
        int blobOffset = len - 10;
        int memoId = BitConverter.ToInt32(buf, blobOffset);
        long blockOffset = memoId & 0xFFFFFF00;
        int cryptIndex = memoId & 0xFF;
        uint fullLength = BitConverter.ToUInt32(buf, blobOffset + 4);
        if (fullLength == 0 || fullLength <= 0 || blockOffset < 0)
            return null!;
        // Example: a 30-byte field keeps up to 20 blob bytes inline, ahead of its reference.
        if (fullLength <= len - 10)
        {
            byte[] data = new byte[fullLength];
            Array.Copy(buf, 0, data, 0, fullLength);
            return data; /* this is the whole blob - it fits in the table record */
        }

        /* see if we can get some data */
        Position = blockOffset;
        // Only the first of the three header bytes is used, as the block type.
        byte type = ReadBytes(3)[0];

        switch (type)
        {
            case 0x00:
                /* 
                 * Not sure that this is correct: DBISAM will not write blank
                 * blocks to avoid the problem that Paradox has of sucking
                 * up all the blank blocks before extending the file. In case
                 * of deletion there must be a free block list in the table
                 * header.
                 *
                 * aqbanking used to return NULL from here.
                 */
                return null!; /* can't really happen */
            case 0x04:
                return null!; /* free memoid ??? */
            // Type 2 holds one blob addressed with index 0xff. The first four bytes of its header
            // must repeat the field's length.
            case 0x02:
            {
                /* may have subblocks */
                if (cryptIndex != 0xff)
                    throw new Exception("Subblock but not a \"full\" record");
                byte[] sb = ReadBytes(6);
                int ndlen = BitConverter.ToInt32(sb, 0);
                if (fullLength != ndlen)
                    throw new Exception("memo lengths in table record and memo block header do not match");
                byte[] rt = ReadBytes(fullLength);
                return rt;
            }
            case 0x03:
            {
                // Type 3 holds a table of 5-byte entries starting 12 bytes in. For example, entry
                // bytes 4, 3, _, _, 5 give (3-1)*16+5 = 37 bytes starting 64 bytes into the block.
                Position = blockOffset + 12 + (cryptIndex * 5);
                byte[] sb = ReadBytes(5);
                int ndlen = (sb[1] - 1) * 16 + sb[4];
                if (fullLength != ndlen)
                    throw new Exception("memo lengths in table record and memo block header do not match");
                Position = blockOffset + (sb[0] * 16);
                byte[] rt = ReadBytes(fullLength);
                return rt;
            }
            default:
                // Any other type byte stops the read with an exception.
                throw new Exception($"Unknown memo block type {type}");
        }
    }
}
