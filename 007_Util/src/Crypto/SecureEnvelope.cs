/*
 * AES-GCM envelope: a Header (sizes, nonce, tag and, for a password, the PBKDF2 hash header with its
 * salt) followed by the cipher text. A password is turned into the key through Hasher; key bytes of
 * another length than 32 are hashed to 32 with SHA-256.
 */
using System.Security.Cryptography;
using System.Text;
using Util.Crypto.Hashing;

namespace Util.Crypto;

public static class SecureEnvelope
{
    private const int KeySize = 32;

    /// <summary>Encrypts the data under a key derived from the password.</summary>
    public static byte[] Envelop(byte[] data, string? password, HashAlgorithmType hashType = HashAlgorithmType.Sha512)
    {
        ArgumentNullException.ThrowIfNull(password);
        var hash = Hasher.HashInternal(password, HashHeader.Default with { HashType = hashType });
        return Seal(data, hash.Data, hash.Header);
    }

    /// <summary>Encrypts the data under the key bytes.</summary>
    public static byte[] Envelop(byte[] data, byte[] key) => Seal(data, KeyOf(key), null);

    /// <summary>Decrypts an envelope made with a password.</summary>
    public static byte[] Open(byte[] envelope, string password)
    {
        ArgumentNullException.ThrowIfNull(password);
        var header = Header.FromBytes(envelope);
        if (header.HashHeader is null) throw new CryptographicException("The envelope was not sealed with a password.");
        var key = Hasher.HashInternal(password, header.HashHeader).Data;
        return Unseal(envelope, header, key);
    }

    /// <summary>Decrypts an envelope made with key bytes.</summary>
    public static byte[] Open(byte[] envelope, byte[] key)
    {
        var header = Header.FromBytes(envelope);
        return Unseal(envelope, header, KeyOf(key));
    }

    private static byte[] KeyOf(byte[] key)
    {
        ArgumentNullException.ThrowIfNull(key);
        return key.Length == KeySize ? key : SHA256.HashData(key);
    }

    private static byte[] Seal(byte[] data, byte[] key, HashHeader? hashHeader)
    {
        ArgumentNullException.ThrowIfNull(data);
        var nonce = RandomNumberGenerator.GetBytes(Header.NonceSize);
        var tag = new byte[Header.TagSize];
        var cipher = new byte[data.Length];
        using (var aes = new AesGcm(key, Header.TagSize))
            aes.Encrypt(nonce, data, cipher, tag);
        var header = Header.Empty with { Nonce = nonce, Tag = tag, HashHeader = hashHeader };
        return [.. header.GetBytes(), .. cipher];
    }

    private static byte[] Unseal(byte[] envelope, Header header, byte[] key)
    {
        var cipher = envelope.AsSpan(header.Length);
        var plain = new byte[cipher.Length];
        using var aes = new AesGcm(key, header.TagLength);
        aes.Decrypt(header.Nonce, cipher, header.Tag, plain);
        return plain;
    }
}

/// <summary>Encrypts and decrypts data with key bytes or a password (SecureEnvelope).</summary>
public static class Encryptor
{
    public static byte[] Encrypt(byte[] data, byte[] key) => SecureEnvelope.Envelop(data, key);

    public static byte[] Encrypt(byte[] data, string password) => SecureEnvelope.Envelop(data, password);

    public static byte[] Encrypt(string text, byte[] key) => SecureEnvelope.Envelop(Encoding.UTF8.GetBytes(text), key);

    /// <summary>Throws (CryptographicException) when the key doesn't fit the data.</summary>
    public static byte[] Decrypt(byte[] data, byte[] key) => SecureEnvelope.Open(data, key);

    /// <summary>Throws (CryptographicException) when the password doesn't fit the data.</summary>
    public static byte[] Decrypt(byte[] data, string password) => SecureEnvelope.Open(data, password);
}
