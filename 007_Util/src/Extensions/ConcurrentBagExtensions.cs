/*
 * Adds a sequence's elements to a ConcurrentBag one by one, so other threads can see a partly
 * added batch.
 */
using System.Runtime.CompilerServices;

using System.Collections.Concurrent;

namespace Util.Extensions;

[System.Diagnostics.DebuggerStepThrough]
public static class ConcurrentBagExtensions
{
    public static void Add<T>(this ConcurrentBag<T> items, IEnumerable<T> itemsToAdd)
    {
        itemsToAdd.ForEach(a => items.Add(a));
    }
}
