/*
 * Wraps Windows DPAPI through ProtectedData with machine scope and no extra entropy, so protected
 * bytes can be unprotected on that computer only, under any account.
 */
using System.Runtime.Versioning;
using System.Security.Cryptography;

namespace Util.Crypto.Secrets;

[SupportedOSPlatform("windows")]
public class SecretsEncryptorWin : ISecretsEncryptor
{
#pragma warning disable CA1720 // Identifier contains type name
    public byte[] Encrypt(byte[] secretBytes)
    {
        return ProtectedData.Protect(secretBytes, null, DataProtectionScope.LocalMachine);
    }
#pragma warning restore CA1720 // Identifier contains type name

    public byte[] Decrypt(byte[] encryptedBytes)
    {
        // Unprotect throws CryptographicException when the bytes were not protected on this
        // machine or are damaged.
        return ProtectedData.Unprotect(encryptedBytes, null, DataProtectionScope.LocalMachine);
    }
}
