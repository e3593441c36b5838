/*
 * A derived hash with the header that reproduces it: the stored form is the header's bytes
 * followed by the hash bytes (Hasher.NewHash / VerifyHash).
 */
namespace Util.Crypto.Hashing;

public sealed record HashData(HashHeader Header, byte[] Data)
{
    /// <summary>Header bytes, then the hash.</summary>
    public byte[] GetBytes() => [.. Header.GetBytes(), .. Data];

    /// <summary>Reads what GetBytes wrote.</summary>
    public static HashData FromBytes(byte[] bytes)
    {
        ArgumentNullException.ThrowIfNull(bytes);
        var header = HashHeaderBytes.FromBytes(bytes);
        return new HashData(header, bytes[header.Length..]);
    }
}
