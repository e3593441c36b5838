/*
 * Static entry point for secrets. Setup picks an encryptor for the running operating system and
 * records the store. After that, each call encrypts before storing and decrypts after retrieving.
 * Setup must run before any other member, since both fields start out null.
 */
using System.Runtime.InteropServices;
using System.Text;

namespace Util.Crypto.Secrets;
#pragma warning disable CA1716 // Identifiers should not match keywords
public static class SecretsManager
#pragma warning restore CA1716 // Identifiers should not match keywords
{
    static ISecretsStore _secretsStore = default!;
    static ISecretsEncryptor _encryptor = default!;

    static OSPlatform GetOsPlatform()
    {
        if (OperatingSystem.IsWindows())
        {
            return OSPlatform.Windows;
        }

        if (OperatingSystem.IsLinux())
        {
            return OSPlatform.Linux;
        }

        if (OperatingSystem.IsMacOS())
        {
            return OSPlatform.OSX;
        }

        // A platform made from this string matches none of the three checks in Setup, so no
        // encryptor is chosen.
        return OSPlatform.Create("any other non-gui platform");
    }

    public static void Setup(ISecretsStore secretsStore)
    {
        ArgumentNullException.ThrowIfNull(secretsStore, "Secrets store cannot be null");
        // The store is kept before the platform check, so it stays set even when the macOS branch
        // throws below.
        _secretsStore = secretsStore;
        var osPlatform = GetOsPlatform();
        if (osPlatform == OSPlatform.Windows)
        {
            _encryptor = new SecretsEncryptorWin();
            return;
        }

        if (osPlatform == OSPlatform.Linux)
        {
            _encryptor = new SecretsEncryptorLinux();
            return;
        }

        // Any platform other than these three falls through and leaves the encryptor null, so
        // later store or retrieve calls throw NullReferenceException.
        if (osPlatform == OSPlatform.OSX)
        {
            throw new NotImplementedException();
        }
    }

    public static Task StoreSecret(string secretKey, byte[] secretValue)
    {
        var encryptedBytes = _encryptor.Encrypt(secretValue);
        var secret = new Secret(secretKey, encryptedBytes);
        return _secretsStore.Store(secret);
    }
    public static Task StoreSecret(string secretKey, string secretValue)
    {
        var encryptedBytes = _encryptor.Encrypt(secretValue);
        var secret = new Secret(secretKey, encryptedBytes);

        return _secretsStore.Store(secret);
    }

    public static async Task<byte[]?> RetrieveSecret(string secretKey)
    {
        var secret = await _secretsStore.Retrieve(secretKey);

        // A missing secret comes back as null without touching the encryptor.
        var decryptedBytes = secret is not null ? _encryptor.Decrypt(secret.Value) : null;
        return decryptedBytes;
    }

    public static async Task<string> RetrieveSecretAsUtf8(string secretKey)
    {
        Encoding encoding = Encoding.UTF8;
        var value = await RetrieveSecret(secretKey);
        // A missing secret yields an empty string, the same result as a stored empty value.
        return encoding.GetString(value ?? []);
    }

    public static Task DeleteSecret(string secretKey)
    {
        return _secretsStore.Delete(secretKey);
    }

    public static Task<bool> SecretExists(string secretKey)
    {
        return _secretsStore.Exists(secretKey);
    }
}
