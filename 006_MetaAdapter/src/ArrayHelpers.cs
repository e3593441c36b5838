/*
 * Array helpers that reject a null array with ArgumentNullException. They return the first
 * element, or default for an empty array, or report whether any element exists.
 */
#nullable enable

using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Auto, CharSet = CharSet.Auto)]
internal static class ArrayHelpers {
    internal static T FirstOrDefaultItem<T>(T[] items) {
        if (items == null) {
            throw new global::System.ArgumentNullException();
        }
        if (items.Length != 0) {
            return items[0];
        }
        return default(T);
    }

    internal static bool HasElements<T>(T[] items) {
        if (items == null) {
            throw new global::System.ArgumentNullException();
        }
        return items.Length != 0;
    }
}
