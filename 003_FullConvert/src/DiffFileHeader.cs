/*
 * Writes and reads a fixed 24-byte little-endian header at the start of a comparison file: a
 * four-byte marker, then the version, then the flag bits, with the remaining bytes zeroed. Reading
 * rewinds the stream first. It falls back to the version-0 default, with both flags set, when the
 * marker or a positive version is missing, and it rejects versions above 1.
 */
using System;

public readonly struct DiffFileHeader
{
    private readonly int _version;
    private readonly ReplicationEngine.Diff.DiffFileFlags _flags;

    public DiffFileHeader(int version, ReplicationEngine.Diff.DiffFileFlags flags)
    {
        _version = version;
        _flags = flags;
    }

    /// <summary>
    /// The default sets both flags, so a file without a header is treated as holding whole rows and
    /// target data.
    /// </summary>
    private static readonly DiffFileHeader _default = new(
        0,
        ReplicationEngine.Diff.DiffFileFlags.WholeRows |
        ReplicationEngine.Diff.DiffFileFlags.TargetData);

    private static ReadOnlySpan<byte> Magic => "SCDF"u8;

    /// <summary>
    /// Default header (version 0, flags = WholeRows | TargetData).
    /// </summary>
    public static DiffFileHeader Empty() => _default;

    public int GetVersion() => _version;
    public ReplicationEngine.Diff.DiffFileFlags GetFlags() => _flags;

    public bool IsEmpty() => GetVersion() == 0;

    /// <summary>
    /// Version 0 means no header was found, so the data starts at offset 0. A header that was found
    /// spans 24 bytes.
    /// </summary>
    public int GetHeaderLength() => IsEmpty() ? 0 : 24;

    public bool HasWholeRows() => (GetFlags() & ReplicationEngine.Diff.DiffFileFlags.WholeRows) != 0;
    public bool HasTargetData() => (GetFlags() & ReplicationEngine.Diff.DiffFileFlags.TargetData) != 0;

    /// <summary>
    /// For example, Create(false, true) gives version 1 with flag value 2.
    /// </summary>
    public static DiffFileHeader Create(bool wholeRows, bool targetData)
        => new(1, (ReplicationEngine.Diff.DiffFileFlags)((wholeRows ? 1 : 0) |
                                                         (targetData ? 2 : 0)));

    public void Write(System.IO.Stream stream)
    {
        Span<byte> buffer = stackalloc byte[24];
        buffer.Clear();
        Magic.CopyTo(buffer);
        System.Buffers.Binary.BinaryPrimitives.WriteInt32LittleEndian(buffer[4..], GetVersion());
        System.Buffers.Binary.BinaryPrimitives.WriteInt32LittleEndian(buffer[8..], (int)GetFlags());
        stream.Write(buffer);
    }

    public static DiffFileHeader Read(System.IO.Stream stream)
    {
        stream.Position = 0;
        if (stream.Length < 24)
            return Empty();
        Span<byte> buffer = stackalloc byte[24];
        stream.ReadExactly(buffer);
        var version = System.Buffers.Binary.BinaryPrimitives.ReadInt32LittleEndian(buffer[4..]);
        if (!buffer.StartsWith(Magic) || version <= 0)
        {
            // Rewinds so that content without a header is read from its start.
            stream.Position = 0;
            return Empty();
        }

        if (version > 1)
            throw new NotSupportedException(
                $"Repository diff file version {version} is newer than " +
                $"supported version {1}.");

        var flags = (ReplicationEngine.Diff.DiffFileFlags)System.Buffers.Binary.BinaryPrimitives.ReadInt32LittleEndian(buffer[8..]);
        return new DiffFileHeader(version, flags);
    }
}
