/*
 * Holds the shared state for reading a Paradox table file: the parsed header and extended header,
 * the field list, the record reader and the memo file. The header, stream, password and memo are
 * assigned after construction. SetEncoding must run once the header is in place, because it may
 * read the extended header's kind. The encryption key comes from the header, and a password is
 * reduced to a 32-bit checksum through BlockScrambler. Dispose releases the record stream and the
 * memo file.
 */
using System.Text;
using System.Buffers;

namespace MetaAdapter.Dbs.Paradox.NativeParadox;

public class ParadoxBase : IDisposable
{
    private const string NoEncoding = "NoEncoding";

    private string _fileName = null!;
    protected string Password = null!;
    protected FileStream RecordStream = null!;
    /// <summary>
    /// Fields returns a fresh array copy of this list, so callers cannot change the list through
    /// Fields.
    /// </summary>
    protected internal readonly List<ParadoxField> _fields = [];
    private ParadoxFileHeader _header = new();
    private readonly FileHeader _blocksHeader = new();
    protected ParadoxRecord Record { get; }
    protected internal ParadoxMemo Memo { get; set; } = null!;

    public ParadoxBase(string fileName)
    {
        FileName = fileName;
        // Record gets a reference back to this file. Memo, RecordStream and Password start unset
        // and must be assigned before use.
        Record = new ParadoxRecord(this);
    }

    protected string FileName { get => _fileName; set => _fileName = value; }

    internal ParadoxFileHeader GetHeader() => _header;
    internal void SetHeader(ParadoxFileHeader header) => _header = header;
    internal FileHeader GetExtendedHeader() => _blocksHeader;

    public ParadoxField[] Fields => _fields.ToArray();

    public long RecordCount => GetHeader().dataOffset;

    protected string FileNameWithExtension(string ext) => Util.Helper.FileNameWithExtension(FileName, ext);

    internal string GetBaseFileName() => Path.GetFileNameWithoutExtension(FileName);
    /// <summary>
    /// The extended header applies only when encryption is above 4 and the file type is 0, 2, 3 or
    /// 5. This decides where the text code page comes from.
    /// </summary>
    protected bool HasHeader4 => GetHeader().encryption > 4 && new[] { 0, 2, 3, 5 }.Contains((int)GetHeader().fileType);

    /// <summary>
    /// The header's fileSize field is the key unless it equals 0xFF00FF00, in which case the
    /// extended header's stamp is used. A key of 0 means IsEncrypted is false.
    /// </summary>
    internal uint GetEncryptionKey() =>
        GetHeader().fileSize != 0xFF00FF00
            ? GetHeader().fileSize
            : GetExtendedHeader().stamp;

    internal uint GetPasswordKey() => CryptPassword(Password);

    internal bool IsEncrypted() => GetEncryptionKey() != 0;

    protected Encoding FileEncoding { get; set; } = null!;
    /// <summary>
    /// A non-empty charset other than "NoEncoding" is parsed as a numeric code page such as "1252";
    /// a non-numeric value makes Convert.ToInt32 throw.
    /// </summary>
    protected void SetEncoding(string? charset) =>
        FileEncoding = string.IsNullOrEmpty(charset) || charset == NoEncoding
            ? GetFileEncoding()
            : Encoding.GetEncoding(Convert.ToInt32(charset));


    private Encoding GetFileEncoding()
    {
        // Without the extended header, text is decoded as ASCII.
        return HasHeader4
            ? Encoding.GetEncoding((int)GetExtendedHeader().kind)
            : Encoding.ASCII;
    }


    /// <summary>
    /// Trailing NUL characters are trimmed from the decoded text.
    /// </summary>
    protected internal string GetStringInCodePage(byte[] bytes) => FileEncoding.GetString(bytes).TrimEnd('\0');

    public void Dispose()
    {
        // Null-conditional because either one may never have been opened.
        RecordStream?.Dispose();
        Memo?.Dispose();
    }

    /// <summary>
    /// Extract the password checksum from the supplied password (an emulation of "ChkPassword()" from pxview)
    /// </summary>
    /// <param name="password">The password that was originally hashed using the same "unscrambling" algorithm we use here</param>
    /// <returns>A version-insensitive checksum, or 0 if none</returns>
    private uint CryptPassword(string? password)
    {
        // A null or empty password yields 0. This check also keeps the fill loop below from
        // running forever on a zero-length password.
        if (string.IsNullOrEmpty(password)) return 0;

        byte[] rgchPassword = Encoding.ASCII.GetBytes(password);
        int cchPassword = rgchPassword.Length;
        // i counts the buffer bytes not yet filled.
        int i = 256;
        byte[] LMEncTable = new byte[256];

        /*
         * initialize work buffer with repeats of the password
         */
        while (i >= cchPassword)
        {
            // Example: a 5-byte password is copied 51 times at offsets 0, 5, ..., 250, which
            // leaves i = 1; the branch below then copies its first byte into slot 255.
            Array.Copy(rgchPassword, 0, LMEncTable, 256 - i, cchPassword);
            i -= cchPassword;
        }

        if (i > 0)
        {
            Array.Copy(rgchPassword, 0, LMEncTable, 256 - i,
                i);
        }


        /*
         * shuffle entries in buffer in 4's
         * permute buffer contents
         * (pcHighPwd)
         */
        BlockScrambler.PermuteAndMaskBlock(LMEncTable, LMEncTable, LMEncTable[0], LMEncTable[1],
                     LMEncTable[2], LMEncTable[3]);

        /* save first byte of encoding */
        byte cFirstChar = LMEncTable[0];

        /* seed the checksum from the first two bytes of the encoding */
        long crc32val = (LMEncTable[1] << 8) + cFirstChar;

        /*
         * copy the password into the working buffer
         */
        Array.Copy(rgchPassword, 0, LMEncTable, 0, cchPassword);
        // The password now overwrites the first bytes of the permuted buffer, and only those
        // cchPassword bytes go through ApplyChainedXor.
        BlockScrambler.ApplyChainedXor(LMEncTable, LMEncTable, cchPassword);

        /* transpose the first bytes of this encoding */
        BlockScrambler.PermuteAndMaskBlock(LMEncTable, LMEncTable, LMEncTable[0], LMEncTable[20],
                     LMEncTable[40], LMEncTable[255]);

        // The checksum is seeded from bytes 0 and 1 of the first permutation and computed over the
        // final 256-byte buffer.
        return (uint)BlockScrambler.ComputeChecksum(crc32val, LMEncTable);
    }
}
