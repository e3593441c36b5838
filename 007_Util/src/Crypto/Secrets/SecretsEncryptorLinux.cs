/*
 * Passes secret bytes through untouched, so on Linux the store receives exactly the bytes it was
 * given.
 */
using System.Runtime.Versioning;

namespace Util.Crypto.Secrets;

[SupportedOSPlatform("linux")]
public class SecretsEncryptorLinux : ISecretsEncryptor
{
#pragma warning disable CA1720 // Identifier contains type name
    /// <summary>
    /// Returns the secret bytes unchanged, without encrypting them.
    /// </summary>
    public byte[] Encrypt(byte[] secretBytes)
    {
        // The same array instance is returned, so later changes to the caller's array show in what
        // was passed on.
        return secretBytes;
    }
#pragma warning restore CA1720 // Identifier contains type name

    /// <summary>
    /// Returns the stored bytes unchanged, without decrypting them.
    /// </summary>
    public byte[] Decrypt(byte[] encryptedBytes)
    {
        return encryptedBytes;
    }
}
