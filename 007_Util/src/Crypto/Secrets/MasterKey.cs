/*
 * Keeps one master key per process. The key is loaded from the secrets store under the name
 * "master". When that entry is absent, the key is made by hashing a password and then stored.
 * SecretsManager.Setup must have run first, since every path here goes through the store.
 */
using System.Security.Cryptography;
using Util.Crypto.Hashing;

namespace Util.Crypto.Secrets;

public static class MasterKey
{

    /// <summary>
    /// Letters, digits and symbols for generated passwords; '+', '/' and '"' appear twice, so
    /// GetString picks them twice as often.
    /// </summary>
    static readonly char[] CustomEnglishCharacters = [.. Enumerable.Range('A', 26).Select(x => (char)x)
                                                                    .Concat([.. Enumerable.Range('a', 26).Select(a => (char)a)])
                                                                    .Concat([.. Enumerable.Range('0', 10).Select(c => (char)c)])
                                                                    .Concat(['+', '/', '!', '@', '#', '$', '%', '^', '&', '*', '(', ')', '[', ']', '{', '}', '<', '>', '?','/', '.' , ',' , ';' , ':' , '"' , '"' , '_' , '|' , '~' , '\\' , '-' , '+' , '='])];
    private static byte[]? _masterKey;
    private static readonly SemaphoreSlim _createLock = new(1, 1);

    /// <summary>
    /// Creates a new master key if one does not already exist.
    /// </summary>
    public static void CreateIfNotExists()
    {
        // Runs the async version on the thread pool and blocks until it finishes; GetResult
        // rethrows its exceptions unwrapped.
        Task.Run(async () => await CreateIfNotExistsAsync()).GetAwaiter().GetResult();
    }
    /// <summary>
    /// Creates a new master key if one does not already exist.
    /// </summary>
#pragma warning disable CA1716 // Identifiers should not match keywords
    public static async Task CreateIfNotExistsAsync(string? password = null)
#pragma warning restore CA1716 // Identifiers should not match keywords
    {
        await _createLock.WaitAsync();
        try
        {
            _masterKey = await SecretsManager.RetrieveSecret("master");
            if (_masterKey is not null)
            {
                return;
            }
            if (string.IsNullOrEmpty(password))
            {
                password = RandomNumberGenerator.GetString(CustomEnglishCharacters, 32);
            }
            // The key is the NewHash byte output, so because of the random salt even a repeated
            // password gives a different key each time.
            _masterKey = Hasher.NewHash(password);
            await SecretsManager.StoreSecret("master", _masterKey);
        }
        finally
        {
            _createLock.Release();
        }
    }
    public static byte[]? Get()
    {
        if (_masterKey is null)
        {
            CreateIfNotExists();
        }
        return _masterKey;
    }
}
