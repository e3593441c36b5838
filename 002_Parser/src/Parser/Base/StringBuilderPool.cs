/*
 * Keeps a thread-safe bag of cleared StringBuilder instances so callers can Rent one, fill it and
 * Return it for reuse. Rent prefers a pooled builder and allocates only when the bag is empty.
 * Return clears the builder and keeps it only while its capacity is at most MaxPooledCapacity.
 */
using System.Collections.Concurrent;
using System.Text;

namespace Parser.Base;

/// <summary>
/// Pools StringBuilder instances to reduce allocation pressure.
/// </summary>
public static class StringBuilderPool
{
    private static readonly ConcurrentBag<StringBuilder> s_pool

        = new ConcurrentBag<StringBuilder>();
    private static readonly int MaxPooledCapacity = 65536;

    /// <summary>
    /// Rents a StringBuilder from the pool, or allocates a new one.
    /// </summary>
    public static StringBuilder Rent(int suggestedCapacity = 1024)
    {
        if (s_pool.TryTake(out StringBuilder? sb))
        {
            if (sb!.Capacity < suggestedCapacity)
            {
                // Raising capacity here can push a builder past MaxPooledCapacity, and Return will
                // then drop it rather than pool it.
                sb.Capacity = suggestedCapacity;
            }

            return sb;
        }

        // A fresh builder's starting capacity is capped: Rent(100000) starts at 65536 and still
        // grows on demand.
        return new StringBuilder(Math.Min(suggestedCapacity, MaxPooledCapacity));
    }

    /// <summary>
    /// Returns a StringBuilder to the pool for reuse.
    /// Drops oversized instances to prevent LOH pollution.
    /// </summary>
    public static void Return(StringBuilder sb)
    {
        if (sb == null) return;
        // Oversized builders are left for the garbage collector, so the bag never holds one above
        // 65536 characters.
        if (sb.Capacity > MaxPooledCapacity) return;
        sb.Clear();
        s_pool.Add(sb);
    }
}
