/*
 * Null-checked array helpers: both throw ArgumentNullException on a null array, FirstOrDefault
 * returns default(T) when empty, and HasItems reports non-emptiness.
 */
using System;
using System.Diagnostics.CodeAnalysis;

internal static class ArrayHelpers
{
    internal static T FirstOrDefault<T>(T[] array)
    {
        if (array == null)
        {
            throw new ArgumentNullException();
        }
        return array.Length == 0 ? default(T) : array[0];
    }

    internal static bool HasItems<T>(T[] array)
    {
        if (array == null)
        {
            throw new ArgumentNullException();
        }
        return array.Length != 0;
    }
}
