/*
 * Builds 21 arrays of 4096 random alphanumeric strings once, at type initialization, and returns a
 * random entry of the requested length. Each length's Random is seeded from the length alone, so
 * the pool contents are identical on every run. Which entry Get returns comes from Random.Shared
 * and is not reproducible.
 */
using System;

namespace Meta.Seeder.Generator;

/// <summary>
/// Pre-computed circular pool of fixed-length alpha strings.
/// 20 pools (one per length 1–20), 4 096 strings each.
/// Eliminates per-call allocation for MaxStringLength values commonly used in production.
/// Strings are safe to share across threads — they are immutable and read-only.
/// </summary>
public static class StringPool
{
    private static readonly string[][] _pool; // index 0 holds length-20 strings, indices 1–20 their own length

    static StringPool()
    {
        // There are 21 slots so that lengths 1 to 20 index directly by their own value.
        _pool = new string[21][];
        for (int len = 0; len <= 20; len++)
            _pool[len] = GeneratePool(len == 0 ? 20 : len);
    }

    private static string[] GeneratePool(int length)
    {
        const int size = 4096;
        var rng = new Random(length * 31 + 17); // deterministic per length
        string[] pool = new string[size];
        // One buffer is reused for every string; new string(buf) copies the characters, so
        // refilling buf does not change strings already stored.
        char[] buf = new char[length];
        const string chars = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789";
        for (int i = 0; i < size; i++)
        {
            for (int j = 0; j < length; j++)
                buf[j] = chars[rng.Next(chars.Length)];
            pool[i] = new string(buf);
        }
        return pool;
    }

    /// <summary>
    /// Returns a pre-computed string of exactly <paramref name="length"/> characters.
    /// Lengths outside [1, 20] are clamped to the nearest pool boundary (1 below 1, 20 above 20).
    /// </summary>
    public static string Get(int length)
    {
        int idx = Math.Clamp(length, 1, 20);
        // For example, Get(7) picks one of the 4096 strings in _pool[7], so the same value can
        // come back on separate calls.
        return _pool[idx][Random.Shared.Next(4096)];
    }
}
