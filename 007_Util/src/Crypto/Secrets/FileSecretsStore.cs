/*
 * A secrets store that keeps each secret as one file in a folder (the value as SecretsManager's
 * encryptor left it). No program of the family hands SecretsManager a store, so this is the one
 * it can be set up with.
 */
using System.Text;

namespace Util.Crypto.Secrets;

public sealed class FileSecretsStore(string folder) : ISecretsStore
{
    private string PathOf(string secretKey)
        => Path.Combine(folder, Convert.ToHexString(Encoding.UTF8.GetBytes(secretKey)) + ".secret");

    public async Task Store(Secret item)
    {
        Directory.CreateDirectory(folder);
        await File.WriteAllBytesAsync(PathOf(item.Key), item.Value).ConfigureAwait(false);
    }

    public async Task<Secret?> Retrieve(string secretKey)
    {
        var path = PathOf(secretKey);
        return File.Exists(path) ? new Secret(secretKey, await File.ReadAllBytesAsync(path).ConfigureAwait(false)) : null;
    }

    public Task Delete(string secretKey)
    {
        File.Delete(PathOf(secretKey));
        return Task.CompletedTask;
    }

    public Task<bool> Exists(string secretKey) => Task.FromResult(File.Exists(PathOf(secretKey)));
}
