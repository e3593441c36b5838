/*
 * Derives PBKDF2 keys from a string under a HashHeader, and checks a string against stored hash
 * bytes by deriving again with the stored header and salt. NewHash and VerifyHash both go through
 * HashInternal, so a change to the derivation affects both creating and checking hashes.
 */
using System.Security.Cryptography;
using System.Text;

namespace Util.Crypto.Hashing;
/// <summary>
/// Provides cryptography utilities for hashing passwords, salting credentials, and verifying plain text values against stored hash data.
/// </summary>
public static class Hasher
{

    internal static HashData HashInternal(string input, HashHeader? hashHeader)
    {
        hashHeader ??= HashHeader.Default;

        // A header that already carries salt, as one parsed from stored bytes does, reuses it;
        // otherwise a random salt of SaltLength bytes is drawn.
        var saltBytes = hashHeader.SaltBytes ?? RandomNumberGenerator.GetBytes(hashHeader.SaltLength);
        var hashedBytes = Rfc2898DeriveBytes.Pbkdf2(input, saltBytes, 
            hashHeader.Iterations * 1000, hashHeader.HashName, hashHeader.KeyLength);

        // The copy keeps the salt actually used, so the returned HashData carries what VerifyHash
        // needs.
        var passedHeader = hashHeader with { SaltBytes = saltBytes };

        return new HashData(passedHeader, hashedBytes);
    }


    /// <summary>
    /// Generates a calculated salt and encrypted hash sequence.
    /// </summary>
    /// <param name="input">The plain un-hashed string text.</param>
    public static byte[] NewHash(string input)
    {
        return HashInternal(input, null).GetBytes();
    }

    /// <summary>
    /// Validates whether the given raw text representation corresponds to an existing encoded hash array.
    /// </summary>
    /// <param name="input">The plain un-hashed input value.</param>
    /// <param name="hashDataBytes">The raw byte array encapsulating hash signatures and header information.</param>
    public static bool VerifyHash(string input, byte[] hashDataBytes)
    {
        var hashData = HashData.FromBytes(hashDataBytes);

        var checkHashBytes = HashInternal(input, hashData.Header).Data;
        // FixedTimeEquals takes the same time whichever bytes differ, and returns false when the
        // lengths differ.
        return CryptographicOperations.FixedTimeEquals(checkHashBytes, hashData.Data);
    }

    public static byte[] NewHashDeterministic(string password)
    {
        // The key is fixed in code, so equal passwords always give the same 32-byte HMAC-SHA256
        // output, with no salt or header.
        var salt = "HMAC_KEY_PLACEHOLDER"u8.ToArray();

        var dataOfPassword = Encoding.UTF8.GetBytes(password);

        var hash = HMACSHA256.HashData(salt, dataOfPassword);
        return hash;
    }
}
