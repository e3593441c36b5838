/*
 * Opens the memo companion of a table as DBT, FPT or DBV, chosen from the table's file-type byte,
 * and reads or writes memo blocks addressed by block number. In open mode the header is read once
 * to learn the block size. Any other mode starts a new file with an empty 512-byte block, writes
 * memos one after another from the current position, and then needs Finish to rewind and write the
 * header. Reads seek to blockNumber × block size and then decode by format. FPT memos carry a
 * big-endian length, dBase 4/7 DBT memos an 8-byte prefix, and other DBT memos end at a 0x1A
 * marker.
 */
using System;
using System.IO;
using System.Runtime.CompilerServices;

namespace MetaAdapter.Dbs.Dbf.NativeDbf;

public class DbfMemo : IDisposable
{
    private readonly DbfMemoType memoType;
    /// <summary>
    /// Stays 512 unless an FPT header, or the DBT header of a dBase 4/7 table, supplies another
    /// size. Every block offset is multiplied by it.
    /// </summary>
    private ushort blockSize = 512;
    private DbfHeader2 dbtHeader;
    private FptMemoHeader fptHeader;
    private readonly FileStream stream;
    private readonly BinaryReader? reader;
    private readonly BinaryWriter? writer;
    private readonly DbfFile dbfFile;
    private readonly bool isDBase3;
    internal DbfMemo(DbfFile dbf, string filename, byte supportedMemoVersions, FileMode mode, FileAccess access, FileShare share)
    {
        dbfFile = dbf;
        memoType = ParseMemoType(supportedMemoVersions);

        // dBase 3 files (0x83) are always DBT with 512-byte blocks
        isDBase3 = supportedMemoVersions == 0x83;

        // The file name comes from the table path and the extension chosen for the memo format, so
        // DBV tables look for a .DBV file.
        var memoFileName = GetMemoFileName(filename, GetMemoType());
        stream = new FileStream(memoFileName, mode, access, share);

        // Only FileMode.Open reads. Every other mode treats the file as new and reserves its first
        // 512 bytes, which is where Finish later writes the header.
        if (mode == FileMode.Open)
        {
            reader = new BinaryReader(stream, System.Text.Encoding.ASCII);
            ReadHeader();
            return;
        }

        writer = new BinaryWriter(stream, System.Text.Encoding.ASCII);
        writer.Write(new byte[512]); // create memo file with an empty 512 byte block
        writer = new BinaryWriter(stream, System.Text.Encoding.ASCII);
    }

    internal DbfMemoType GetMemoType()
    {
        return memoType;
    }

    internal ushort GetBlockSize()
    {
        return blockSize;
    }

    private void SetBlockSize(ushort blockSize)
    {
        this.blockSize = blockSize;
    }

    private bool IsDBase3()
    {
        return isDBase3;
    }

    /// <summary>
    /// Uses integer division, so a partly filled last block is not counted. A 1600-byte file with
    /// 512-byte blocks gives 3.
    /// </summary>
    public uint NextFreeBlock => (uint)(stream.Length / GetBlockSize());

    /// <summary>
    /// Only dBase 4 and 7 memo tables keep a block size in the DBT header and prefix each memo with
    /// a length. Other DBT memos run until a 0x1A byte.
    /// </summary>
    public bool SupportsVariableBlockLength => dbfFile.GetHeader().GetVersion() is DbfVersion.DBase4Memo or DbfVersion.DBase7Memo;

    /// <summary>
    /// Maps the table's file-type byte to a memo format. A byte not listed matches no arm, so the
    /// switch expression throws.
    /// </summary>
    internal static DbfMemoType ParseMemoType(byte version)
    {
        return version switch
        {
            0x83 => DbfMemoType.Dbt,
            0x8B => DbfMemoType.Dbt,
            0x8C => DbfMemoType.Dbt,
            0x30 => DbfMemoType.Fpt,
            0x31 => DbfMemoType.Fpt,
            0x32 => DbfMemoType.Fpt,
            0xF5 => DbfMemoType.Fpt,
            0x03 => DbfMemoType.Dbv,
            0x04 => DbfMemoType.Dbv
        };
    }

    internal static string GetMemoFileName(string dbfFilename, DbfMemoType memoFileType)
    {
        return memoFileType switch
        {
            DbfMemoType.Dbt => Util.Helper.FileNameWithExtension(dbfFilename, ".DBT"),
            DbfMemoType.Fpt => Util.Helper.FileNameWithExtension(dbfFilename, ".FPT"),
            DbfMemoType.Dbv => Util.Helper.FileNameWithExtension(dbfFilename, ".DBV")
        };
    }

    /// <summary>
    /// Must run before any ReadBytes, because the block size it sets decides every later seek.
    /// </summary>
    private void ReadHeader()
    {
        switch (GetMemoType())
        {
            case DbfMemoType.Dbt:
                dbtHeader.Read(reader!);
                // dBase 4 memos use file header to store block size
                if (SupportsVariableBlockLength)
                {
                    SetBlockSize(dbtHeader.GetRecordSize());
                }
                break;
            case DbfMemoType.Fpt:
                fptHeader.Read(reader!);
                SetBlockSize(fptHeader.BlockSize);
                break;
            case DbfMemoType.Dbv:
                // DBV doesn't use a main header block
                break;
            default:
                throw new SwitchExpressionException(GetMemoType());
        }
    }

    private void WriteHeader()
    {
        switch (GetMemoType())
        {
            case DbfMemoType.Dbt:
                dbtHeader.Write(writer!, GetBlockSize());
                break;
            case DbfMemoType.Fpt:
                fptHeader.Write(writer!, GetBlockSize());
                break;
            case DbfMemoType.Dbv:
                // DBV doesn't use a main header block
                break;
            default:
                throw new SwitchExpressionException(GetMemoType());
        }
    }

    public void Dispose()
    {
        reader?.Dispose();
        writer?.Dispose();
        stream?.Dispose();
    }

    public byte[] ReadBytes(int blockNumber)
    {
        // The cast to long comes before the multiply, so large block numbers do not overflow int.
        // Block 7 with 64-byte FPT blocks seeks to byte 448.
        var position = (long) blockNumber * GetBlockSize();
        stream.Seek(position, SeekOrigin.Begin);

        return GetMemoType() switch
        {
            DbfMemoType.Dbt => ReadDbtBytes(),
            DbfMemoType.Fpt => ReadFptBytes()
        };
    }

    public string ReadMemo(int blockNumber)
    {
        // Decodes through the table's code page, so memo text uses the same charset as the field
        // values.
        return dbfFile.DecodeString(ReadBytes(blockNumber));
    }

    private byte[] ReadFptBytes()
    {
        // FPT stores the block signature and the length big-endian, hence the byte reversal. The
        // signature is read only to move past it.
        var file_signature = Util.Helper.ReverseUInt32(reader!.ReadUInt32());
        var length         = Util.Helper.ReverseUInt32(reader.ReadUInt32());

        // The length is checked before the array is allocated, so a corrupt length larger than the
        // rest of the file throws instead of sizing a huge buffer.
        if (length > reader.BaseStream.Length - reader.BaseStream.Position)
        {
            throw new InvalidDataException("Memo length exceeds the size of the memo file.");
        }

        var bytes          = new byte[length];
        reader.Read(bytes, 0, (int)length);
        return bytes;
    }

    private byte[] ReadDbtBytes()
    {
        var bytes = new MemoryStream();

        // Fixed-block DBT: whole blocks are copied until one contains 0x1A, and only the bytes
        // before the marker are kept. For a 700-character memo with 512-byte blocks, the first
        // block is copied whole and 188 bytes are taken from the second. A read shorter than a
        // full block ends the loop.
        if (!SupportsVariableBlockLength)
        {
            var readBytes = new byte[GetBlockSize()];

            while (stream.Read(readBytes, 0, GetBlockSize()) >= GetBlockSize())
            {
                var eofIndex = Array.IndexOf(readBytes, (byte) 0x1A);
                if (eofIndex >= 0)
                {
                    bytes.Write(readBytes, 0, eofIndex);
                    break;
                }

                bytes.Write(readBytes, 0, GetBlockSize());
            }

            return bytes.ToArray();
        }

        // A dBase 4/7 memo starts with 4 skipped bytes and then a length that includes this 8-byte
        // prefix. A raw value of 108 therefore means 100 bytes of memo.
        reader!.ReadUInt32(); // \x00\x00\x00\x00 4 bytes - null
        var rawLength = reader.ReadUInt32();

        // Values below 8 are rejected first, so the unsigned subtraction cannot wrap around to a
        // huge length.
        if (rawLength < 8 || rawLength - 8 > reader.BaseStream.Length - reader.BaseStream.Position)
        {
            throw new InvalidDataException("Memo length exceeds the size of the memo file.");
        }

        var length = rawLength - 8;
        var memoBytes = new byte[length];
        reader.Read(memoBytes, 0, (int)length);
        // Seek to next block - not all memo bytes are used
        reader.BaseStream.Seek((int)(GetBlockSize() - length - 8), SeekOrigin.Current);
        return memoBytes;
    }

    /// <summary>
    /// Binary memo. DBT writes a zero word and a little-endian byte count that includes this 8-byte
    /// prefix, then zeros up to PaddedSize of the prefix plus the data. FPT writes a zero
    /// signature and a big-endian count, then zeros up to PaddedSize of the 8-byte prefix plus the
    /// data.
    /// </summary>
    public void Write(byte[] bytes)
    {
        switch (GetMemoType())
        {
            case DbfMemoType.Dbt:
                if (IsDBase3())
                {
                    throw new Exception("Bytes memo not allowed in dBase III memo format.");
                }

                writer!.Write(0);
                writer.Write(bytes.Length + 8);
                writer.Write(bytes);
                var dbtPaddedSize = Util.Helper.PaddedSize(8 + bytes.Length, GetBlockSize());
                if (8 + bytes.Length < dbtPaddedSize)
                {
                    writer.Write(new byte[dbtPaddedSize - 8 - bytes.Length]);
                }
                break;
            case DbfMemoType.Fpt:
                var total = 8 + bytes.Length;
                var paddedSize = Util.Helper.PaddedSize(total, GetBlockSize());

                writer!.Write(0); // reserved
                writer.Write(Util.Helper.ReverseUInt32((uint)bytes.Length));
                writer.Write(bytes);

                if (total < paddedSize)
                {
                    writer.Write(new byte[paddedSize - total]);
                }

                break;
            default:
                throw new SwitchExpressionException(GetMemoType());
        }
    }

    /// <summary>
    /// Text memo. DBT pads the encoded text with spaces to one less than the padded size and then appends
    /// 0x1A, except dBase 4/7 tables, which store the encoded text as a binary memo. FPT writes
    /// signature 1 and the encoded byte count big-endian, then pads with NULs so the
    /// 8-byte prefix plus the text fills the padded size.
    /// </summary>
    public void Write(string s)
    {
        switch (GetMemoType())
        {
            case DbfMemoType.Dbt:
                if (SupportsVariableBlockLength)
                {
                    Write(dbfFile.GetBytesInCodePage(s));
                    break;
                }
                var bytes = dbfFile.GetBytesInCodePage(s);
                var length = Util.Helper.PaddedSize(bytes.Length + 1, GetBlockSize());

                writer!.Write(bytes);
                writer.Write(System.Linq.Enumerable.Repeat((byte)' ', length - 1 - bytes.Length).ToArray());
                writer.Write((byte)0x1A);
                break;
            case DbfMemoType.Fpt:
                var fptBytes = dbfFile.GetBytesInCodePage(s);
                var size = Util.Helper.PaddedSize(fptBytes.Length + 8, GetBlockSize());
                writer!.Write(Util.Helper.ReverseUInt32(1));
                writer.Write(Util.Helper.ReverseUInt32((uint)fptBytes.Length));

                writer.Write(fptBytes);
                writer.Write(new byte[size - 8 - fptBytes.Length]);
                break;
            default:
                throw new SwitchExpressionException(GetMemoType());
        }
    }

    /// <summary>
    /// Call once after all memos are written. It rewinds to position 0 and writes the header over
    /// the block reserved when the file was created. For DBV nothing is written.
    /// </summary>
    public void Finish()
    {
        // Update memo header
        writer!.BaseStream.Position = 0;
        WriteHeader();
    }
}
