/*
 * Describes and stores the fixed 24-byte header of a diff file: the ASCII bytes SCDF, a
 * little-endian Int32 version at offset 4, a little-endian Int32 flags value at offset 8, and
 * twelve zero bytes. A version of 0 marks a file with no header, and such files are read as whole
 * rows with target data.
 */
using System;
using System.Buffers.Binary;
using System.IO;

public readonly struct DiffFileHeader
{
    private readonly int versionValue;
    private readonly ReplicationEngine.Diff.DiffFileFlags flagsValue;

    public DiffFileHeader(int version, ReplicationEngine.Diff.DiffFileFlags flags)
    {
        versionValue = version;
        flagsValue = flags;
    }

    private static readonly DiffFileHeader DefaultHeader = new DiffFileHeader(0, ReplicationEngine.Diff.DiffFileFlags.WholeRows | ReplicationEngine.Diff.DiffFileFlags.TargetData);

    private static ReadOnlySpan<byte> Magic() => "SCDF"u8;

    public static DiffFileHeader Default()
        => DefaultHeader;

    public int Version()
        => versionValue;

    public ReplicationEngine.Diff.DiffFileFlags Flags()
        => flagsValue;

    public bool IsUnversioned()
        => Version() == 0;

    /// <summary>
    /// Readers skip this many bytes; 24 matches exactly what Write emits.
    /// </summary>
    public int GetHeaderLength()
        => IsUnversioned() ? 0 : 24;

    public bool HasWholeRows()
        => (Flags() & ReplicationEngine.Diff.DiffFileFlags.WholeRows) != 0;

    public bool HasTargetData()
        => (Flags() & ReplicationEngine.Diff.DiffFileFlags.TargetData) != 0;

    public static DiffFileHeader Create(bool wholeRows, bool targetData)
        => new DiffFileHeader(1, (wholeRows ? ReplicationEngine.Diff.DiffFileFlags.WholeRows : 0) | (targetData ? ReplicationEngine.Diff.DiffFileFlags.TargetData : 0));

    public void Write(Stream stream)
    {
        Span<byte> header = stackalloc byte[24];
        // Clearing guarantees that bytes 12 to 23 are zero even if locals are not
        // zero-initialized.
        header.Clear();
        Magic().CopyTo(header);
        BinaryPrimitives.WriteInt32LittleEndian(header[4..], Version());
        BinaryPrimitives.WriteInt32LittleEndian(header[8..], (int)Flags());
        stream.Write(header);
    }

    public static DiffFileHeader Read(Stream stream)
    {
        // The stream must be seekable. On every Default return the position ends at 0, so the data
        // is read from the start; a valid header leaves it at 24.
        stream.Position = 0;
        if (stream.Length < 24)
            return Default();

        Span<byte> header = stackalloc byte[24];
        stream.ReadExactly(header);
        var version = BinaryPrimitives.ReadInt32LittleEndian(header[4..]);
        if (!header.StartsWith(Magic()) || version <= 0)
        {
            stream.Position = 0;
            return Default();
        }

        // Versions above 1 are rejected rather than read as defaults.
        if (version > 1)
        {
            throw new NotSupportedException($"{ResourceStrings.GetString(-1948799959)}{version}{ResourceStrings.GetString(-1948799510)}{1}{ResourceStrings.GetString(-1948799595)}");
        }

        var flags = (ReplicationEngine.Diff.DiffFileFlags)BinaryPrimitives.ReadInt32LittleEndian(header[8..]);
        return new DiffFileHeader(version, flags);
    }
}
