namespace Util.Crypto.Secrets;

/// <summary>
/// Interface for persisting and retrieving secrets.
/// </summary>
public interface ISecretsStore
{
    /// <summary>
    /// Stores a secret item.
    /// </summary>
    /// <param name="item">The secret to store.</param>
    Task Store(Secret item);

    /// <summary>
    /// Retrieves a secret by key.
    /// </summary>
    /// <param name="secretKey">The key to query.</param>
    /// <returns>The secret if found; otherwise null.</returns>
    Task<Secret?> Retrieve(string secretKey);

    /// <summary>
    /// Deletes a secret by key (if present).
    /// </summary>
    /// <param name="secretKey">The key to delete.</param>
    Task Delete(string secretKey);

    /// <summary>
    /// Checks existence of a secret by key.
    /// </summary>
    /// <param name="secretKey">The key to check.</param>
    Task<bool> Exists(string secretKey);
}
