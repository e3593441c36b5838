namespace Util.Crypto.Hashing;

/// <summary>
/// The supported hash algorithms to embed within secure envelopes.
/// </summary>
public enum HashAlgorithmType : ushort
{
    /// <summary>The default value when no hash algorithm is specified.</summary>
    None = 0,

    /// <summary>The MD5 hash algorithm.</summary>
    Md5 = 0x8003,

    /// <summary>The SHA-1 hash algorithm.</summary>
    Sha1 = 0x8004,

    /// <summary>The SHA-256 hash algorithm.</summary>
    Sha256 = 0x800C,

    /// <summary>The SHA-384 hash algorithm.</summary>
    Sha384 = 0x800D,

    /// <summary>The SHA-512 hash algorithm.</summary>
    Sha512 = 0x800E
}
