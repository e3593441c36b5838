/*
 * The other half of Header: the sizes the static constructor fixes, and the header's byte form
 * (Length, Version, NonceLength, TagLength as little-endian ushorts, then nonce, tag and the
 * CipherTextOffset bytes of the hash section) as SecureEnvelope writes and reads it.
 */
using System.Buffers.Binary;
using Util.Crypto.Hashing;

namespace Util.Crypto;

internal sealed partial record Header
{
    /// <summary>Nonce size of AES-GCM in bytes.</summary>
    public static ushort NonceSize { get; }

    /// <summary>Tag size of AES-GCM in bytes.</summary>
    public static ushort TagSize { get; }

    /// <summary>Total size of a header in bytes.</summary>
    public static ushort HeaderLength { get; }

    /// <summary>A header with the sizes only.</summary>
    public static Header Empty { get; }

    /// <summary>The header as bytes (HeaderLength of them).</summary>
    public byte[] GetBytes()
    {
        var bytes = new byte[Length];
        var span = bytes.AsSpan();
        BinaryPrimitives.WriteUInt16LittleEndian(span[0..], Length);
        BinaryPrimitives.WriteUInt16LittleEndian(span[2..], Version);
        BinaryPrimitives.WriteUInt16LittleEndian(span[4..], NonceLength);
        BinaryPrimitives.WriteUInt16LittleEndian(span[6..], TagLength);
        Nonce?.CopyTo(span[8..]);
        Tag?.CopyTo(span[(8 + NonceLength)..]);
        HashHeader?.GetBytes().CopyTo(span[(8 + NonceLength + TagLength)..]);
        return bytes;
    }

    /// <summary>Reads a header from the front of an envelope.</summary>
    public static Header FromBytes(ReadOnlySpan<byte> bytes)
    {
        if (bytes.Length < 8) throw new ArgumentException("Data too short for a header.", nameof(bytes));
        var length = BinaryPrimitives.ReadUInt16LittleEndian(bytes[0..]);
        var version = BinaryPrimitives.ReadUInt16LittleEndian(bytes[2..]);
        var nonceLength = BinaryPrimitives.ReadUInt16LittleEndian(bytes[4..]);
        var tagLength = BinaryPrimitives.ReadUInt16LittleEndian(bytes[6..]);
        var offset = (ushort)(length - 8 - nonceLength - tagLength);
        if (bytes.Length < length || length < 8 + nonceLength + tagLength)
            throw new ArgumentException("Invalid header.", nameof(bytes));
        var nonce = bytes.Slice(8, nonceLength).ToArray();
        var tag = bytes.Slice(8 + nonceLength, tagLength).ToArray();
        var hashSection = bytes.Slice(8 + nonceLength + tagLength, offset);
        var hashHeader = hashSection.ContainsAnyExcept((byte)0) ? HashHeaderBytes.FromBytes(hashSection) : null;
        return new Header(length, version, nonceLength, tagLength, offset, nonce, tag, hashHeader);
    }
}

/// <summary>The byte form of a HashHeader: six little-endian ushorts, then the salt.</summary>
internal static class HashHeaderBytes
{
    public static byte[] GetBytes(this HashHeader header)
    {
        var salt = header.SaltBytes ?? [];
        var bytes = new byte[12 + salt.Length];
        var span = bytes.AsSpan();
        BinaryPrimitives.WriteUInt16LittleEndian(span[0..], (ushort)bytes.Length);
        BinaryPrimitives.WriteUInt16LittleEndian(span[2..], header.Version);
        BinaryPrimitives.WriteUInt16LittleEndian(span[4..], header.KeyLength);
        BinaryPrimitives.WriteUInt16LittleEndian(span[6..], (ushort)header.HashType);
        BinaryPrimitives.WriteUInt16LittleEndian(span[8..], header.Iterations);
        BinaryPrimitives.WriteUInt16LittleEndian(span[10..], (ushort)salt.Length);
        salt.CopyTo(span[12..]);
        return bytes;
    }

    public static HashHeader FromBytes(ReadOnlySpan<byte> bytes)
    {
        if (bytes.Length < 12) throw new ArgumentException("Data too short for a hash header.", nameof(bytes));
        var length = BinaryPrimitives.ReadUInt16LittleEndian(bytes[0..]);
        var saltLength = BinaryPrimitives.ReadUInt16LittleEndian(bytes[10..]);
        if (bytes.Length < 12 + saltLength) throw new ArgumentException("Invalid hash header.", nameof(bytes));
        return new HashHeader(
            length,
            BinaryPrimitives.ReadUInt16LittleEndian(bytes[2..]),
            BinaryPrimitives.ReadUInt16LittleEndian(bytes[4..]),
            (HashAlgorithmType)BinaryPrimitives.ReadUInt16LittleEndian(bytes[6..]),
            BinaryPrimitives.ReadUInt16LittleEndian(bytes[8..]),
            saltLength,
            bytes.Slice(12, saltLength).ToArray());
    }
}
