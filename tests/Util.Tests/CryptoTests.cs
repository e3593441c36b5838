/*
 * Exercises secret storage, master key creation, password hashing, Brotli compression with
 * encryption, and the Encryptor. SecretsManager is static and takes its store through Setup, so
 * each test gives it a store over a new temporary folder before using it. MeetingStore wraps such
 * a store so that two first lookups of the master key overlap, and it counts how many secrets get
 * written.
 */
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
        // A new GUID-named folder per run keeps secrets from earlier runs or other tests out of
        // this one.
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
        // A missing secret reads as null bytes, but as an empty string through the UTF-8 reader.
        Assert.Equal(string.Empty, await SecretsManager.RetrieveSecretAsUtf8("db-password"));
    }

    // Holds each lookup until a second one arrives (or a while passes), and counts what is stored.
    sealed class MeetingStore(ISecretsStore inner) : ISecretsStore
    {
        /// <summary>
        /// Counts Retrieve calls; the second call releases the first.
        /// </summary>
        int _lookups;
        /// <summary>
        /// Stays unset until the second lookup, so the first caller blocks in Wait.
        /// </summary>
        readonly ManualResetEventSlim _met = new();
        /// <summary>
        /// A public field so that Interlocked can take it by ref; the test reads it to see how many
        /// secrets were written.
        /// </summary>
        public int Stores;
        public Task Store(Secret item) { Interlocked.Increment(ref Stores); return inner.Store(item); }
        public Task<Secret?> Retrieve(string secretKey)
        {
            if (Interlocked.Increment(ref _lookups) == 2) _met.Set();
            // The first caller waits here until the second arrives; the second passes because the
            // event is already set, and the 2 s limit keeps a lone lookup from hanging.
            _met.Wait(TimeSpan.FromSeconds(2));
            return inner.Retrieve(secretKey);
        }
        public Task Delete(string secretKey) => inner.Delete(secretKey);
        public Task<bool> Exists(string secretKey) => inner.Exists(secretKey);
    }

    [Fact]
    public async Task MasterKey_FirstGetOnTwoThreads_MakesAndStoresOneKey()
    {
        // Callers that ask for the master key at once all get the one key that the store keeps.
        var store = new MeetingStore(new FileSecretsStore(Path.Combine(Path.GetTempPath(), "util-tests", Guid.NewGuid().ToString("N"))));
        SecretsManager.Setup(store);

        // LongRunning gives each call its own thread, so both can block inside MeetingStore at
        // once instead of one waiting on the other.
        var keys = await Task.WhenAll(Task.Factory.StartNew(MasterKey.Get, TaskCreationOptions.LongRunning),
                                      Task.Factory.StartNew(MasterKey.Get, TaskCreationOptions.LongRunning));

        // Both callers looked the key up before either had stored one, yet exactly one key was
        // written.
        Assert.Equal(1, store.Stores);
        Assert.Equal(keys[0], keys[1]);
        // The key both callers got is the one kept under "master".
        Assert.Equal(await SecretsManager.RetrieveSecret("master"), keys[0]);
    }

    [Fact]
    public void Hasher_VerifiesOnlyTheSamePassword()
    {
        var stored = Hasher.NewHash("correct horse");

        Assert.True(Hasher.VerifyHash("correct horse", stored));
        Assert.False(Hasher.VerifyHash("correct horse!", stored));
        // Two hashes of the same password differ, while the deterministic variant gives equal
        // output for equal input.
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
        // 10,000 identical characters compress to fewer than 200 bytes.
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
        // ThrowsAny also accepts any subclass of CryptographicException.
        Assert.ThrowsAny<CryptographicException>(() => Encryptor.Decrypt(sealedWithKey, RandomNumberGenerator.GetBytes(32)));
        Assert.ThrowsAny<CryptographicException>(() => Encryptor.Decrypt(sealedWithPassword, "other"));
        // a wrong key falls back to the default key, which is a hidden string here, so nothing decrypts
        Assert.ThrowsAny<Exception>(() => CompressionHelper.BrotliDecompressDecrypt<Payload>(
            CompressionHelper.BrotliCompressEncrypt(new Payload("a", []), RandomNumberGenerator.GetBytes(32)), RandomNumberGenerator.GetBytes(32)));
    }
}
