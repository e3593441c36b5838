/*
 * Describes how a PBKDF2 hash was derived: key length, hash algorithm, iteration count in
 * thousands and salt, added to the length and version kept by HeaderBase. Hasher reads these
 * values to derive a key. It then stores the salt it used in a copy, so the header alone can
 * reproduce the same hash later.
 */
using System.Runtime.CompilerServices;
using System.Security.Cryptography;

namespace Util.Crypto.Hashing;

/// <summary>
/// A standardized record structure for encoding PBKDF2 hashing inputs, iteration counts, and random salt byte buffers.
/// </summary>
/// <remarks>
/// Initializes a new instance of the <see cref="HashHeader"/> record structure.
/// </remarks>
public record HashHeader(ushort Length, ushort Version, ushort KeyLength, HashAlgorithmType HashType, ushort Iterations, ushort SaltLength, byte[]? SaltBytes = null) : HeaderBase(Length, Version), IEquatable<HashHeader>
{
    /// <summary>
    /// The positional parameters only seed these fields. The explicit properties below replace the
    /// generated ones, and their init accessors let with-expressions write the same fields.
    /// </summary>
    private readonly ushort _keyLength = KeyLength;
    private readonly HashAlgorithmType _hashType = HashType;
    private readonly ushort _iterations = Iterations;
    private readonly ushort _saltLength = SaltLength;
    /// <summary>
    /// Record equality compares this array by reference, so two headers whose salts match byte for
    /// byte but sit in separate arrays are not equal.
    /// </summary>
    private readonly byte[]? _saltBytes = SaltBytes;

    public const ushort VERSION_MAX = 0x001;

    /// <summary>
    /// Gets the length of the derived hashing key.
    /// </summary>
    public ushort KeyLength 
    {
        get => _keyLength;
        init => _keyLength = value;
    }

    /// <summary>
    /// Gets the specific cryptographic hash algorithm configuration utilized.
    /// </summary>
    public HashAlgorithmType HashType 
    {
        get => _hashType;
        init => _hashType = value;
    }

    /// <summary>
    /// Gets the number of PBKDF2 computation iterations, in thousands.
    /// </summary>
    public ushort Iterations 
    {
        // Hasher multiplies this value by 1000, so the default of 100 gives 100,000 PBKDF2
        // iterations; the ushort range caps the count at 65,535,000.
        get => _iterations;
        init => _iterations = value;
    }

    /// <summary>
    /// Gets the secure salt byte length.
    /// </summary>
    public ushort SaltLength 
    {
        get => _saltLength;
        init => _saltLength = value;
    }

    /// <summary>
    /// Gets the unique cryptographic salt byte sequence.
    /// </summary>
    public byte[]? SaltBytes 
    {
        // Default leaves this null, so Hasher draws a fresh random salt of SaltLength (16) bytes
        // for every new hash.
        get => _saltBytes;
        init => _saltBytes = value;
    }

    /// <summary>
    /// Gets the framework hash name enumeration corresponding to the configuration.
    /// </summary>
    public HashAlgorithmName HashName => HashType switch
    {
        HashAlgorithmType.Md5 => HashAlgorithmName.MD5,
        HashAlgorithmType.Sha1 => HashAlgorithmName.SHA1,
        HashAlgorithmType.Sha256 => HashAlgorithmName.SHA256,
        HashAlgorithmType.Sha384 => HashAlgorithmName.SHA384,
        HashAlgorithmType.Sha512 => HashAlgorithmName.SHA512,
        _ => throw new SwitchExpressionException(HashType),
    };

    /// <summary>
    /// Standard header configuration defaults.
    /// </summary>
    public static readonly HashHeader Default = new
    (
        Length: 0x001c, // 28 bytes
        Version: 0x0001,
        KeyLength: 0x0020, // 32 bytes
        HashType: HashAlgorithmType.Sha512, // 0x800C (32780)
        Iterations: 100,
        SaltLength: 16,
        SaltBytes: null
    );
}
