/*
 * Array helpers that throw ArgumentNullException for a null array; one returns the first element
 * or default when empty, one reports non-emptiness.
 */
using System;

internal static class ArrayExtensions2
{
    internal static T? FirstOrDefaultItem<T>(T[]? items)
        => items == null
            ? throw new ArgumentNullException()
            : items.Length != 0
                ? items[0]
                : default;

    internal static bool HasItems<T>(T[]? items)
        => items == null
            ? throw new ArgumentNullException()
            : items.Length != 0;
}
