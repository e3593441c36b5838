using System.Security.Cryptography;
using System.Text;
using Util.Crypto;
using Util.Crypto.Hashing;
using Util.Crypto.Secrets;
using Util.Helpers;
using Xunit;

namespace Util.Tests;

public class CryptoTests
{
    public sealed record Payload(string Name, int[] Values);

    [Fact]
    public async Task Secrets_StoreAndRead_BackThroughTheStore()
    {
        var folder = Path.Combine(Path.GetTempPath(), "util-tests", Guid.NewGuid().ToString("N"));
        SecretsManager.Setup(new FileSecretsStore(folder));

        await SecretsManager.StoreSecret("db-password", "s3cr3t");
        await SecretsManager.StoreSecret("key", new byte[] { 1, 2, 3 });

        Assert.True(await SecretsManager.SecretExists("db-password"));
        Assert.Equal("s3cr3t", await SecretsManager.RetrieveSecretAsUtf8("db-password"));
        Assert.Equal(new byte[] { 1, 2, 3 }, await SecretsManager.RetrieveSecret("key"));

        await SecretsManager.DeleteSecret("db-password");
        Assert.False(await SecretsManager.SecretExists("db-password"));
        Assert.Null(await SecretsManager.RetrieveSecret("db-password"));
        Assert.Equal(string.Empty, await SecretsManager.RetrieveSecretAsUtf8("db-password"));
    }

    [Fact]
    public void Hasher_VerifiesOnlyTheSamePassword()
    {
        var stored = Hasher.NewHash("correct horse");

        Assert.True(Hasher.VerifyHash("correct horse", stored));
        Assert.False(Hasher.VerifyHash("correct horse!", stored));
        Assert.NotEqual(stored, Hasher.NewHash("correct horse"));
        Assert.Equal(Hasher.NewHashDeterministic("pw"), Hasher.NewHashDeterministic("pw"));
    }

    [Fact]
    public void Compression_CompressEncryptThenDecompressDecrypt_GivesTheObjectBack()
    {
        var key = RandomNumberGenerator.GetBytes(32);
        var payload = new Payload("tables", [1, 2, 3]);

        var packed = CompressionHelper.BrotliCompressEncrypt(payload, key);
        var back = CompressionHelper.BrotliDecompressDecrypt<Payload>(packed, key);

        Assert.Equal(payload.Name, back!.Name);
        Assert.Equal(payload.Values, back.Values);
        var text = new string('x', 10_000);
        var compressed = CompressionHelper.BrotliCompress(Encoding.UTF8.GetBytes(text));
        Assert.True(compressed!.Length < 200);
        Assert.Equal(text, CompressionHelper.BrotliDecompress(compressed));
    }

    [Fact]
    public void Encryptor_WrongKeyOrPassword_IsRefused()
    {
        var data = Encoding.UTF8.GetBytes("secret data");
        var sealedWithKey = Encryptor.Encrypt(data, RandomNumberGenerator.GetBytes(32));
        var sealedWithPassword = Encryptor.Encrypt(data, "pw");

        Assert.Equal(data, Encryptor.Decrypt(sealedWithPassword, "pw"));
        Assert.ThrowsAny<CryptographicException>(() => Encryptor.Decrypt(sealedWithKey, RandomNumberGenerator.GetBytes(32)));
        Assert.ThrowsAny<CryptographicException>(() => Encryptor.Decrypt(sealedWithPassword, "other"));
        // a wrong key falls back to the default key, which is a hidden string here, so nothing decrypts
        Assert.ThrowsAny<Exception>(() => CompressionHelper.BrotliDecompressDecrypt<Payload>(
            CompressionHelper.BrotliCompressEncrypt(new Payload("a", []), RandomNumberGenerator.GetBytes(32)), RandomNumberGenerator.GetBytes(32)));
    }
}
