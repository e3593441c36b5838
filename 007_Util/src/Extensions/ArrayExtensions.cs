/*
 * Null-tolerant helpers for arrays: a null input becomes an empty array or counts as empty.
 */
using System.Runtime.CompilerServices;

using System.Diagnostics.CodeAnalysis;

namespace Util.Extensions;

[System.Diagnostics.DebuggerStepThrough]
public static class ArrayExtensions
{
    public static T[] Except<T>(this T[]? items, T item)
    {
        // LINQ Except also removes duplicates, so removing 2 from [1, 2, 2, 3, 3] gives [1, 3].
        return items?.Except([item]).ToArray() ?? [];
    }

    public static T[] EmptyIf<T>(this T[]? items, bool isEmpty)
    {
        // Returns the given instance, not a copy.
        return items is null || isEmpty ? [] : items;
    }

    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    public static bool IsEmpty<T>([NotNullWhen(false)] this T[]? items)
    {
        return items is not { Length: > 0 };
    }

    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    public static bool HasItems<T>([NotNullWhen(true)] this T[]? items)
    {
        return items is { Length: > 0 };
    }
}
