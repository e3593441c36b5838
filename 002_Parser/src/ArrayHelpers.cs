/*
 * Returns an array's first element, or the element type's default when the array is empty, and
 * throws ArgumentNullException for a null array.
 */
using System;

internal static class ArrayHelpers
{
    internal static T FirstOrDefault<T>(T[] source)
    {
        if (source == null) {
            throw new ArgumentNullException();
        }

        if (source.Length != 0) {
            return source[0];
        }

        return default(T);
    }
}
