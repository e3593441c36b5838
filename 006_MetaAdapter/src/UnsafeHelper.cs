/*
 * Reinterprets a buffer value as elements of another type without copying, and neither method
 * checks that the length or index stays inside the buffer.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

internal sealed class UnsafeHelper
{
    internal static ReadOnlySpan<TElement> AsReadOnlySpan<TBuffer, TElement>(
        in TBuffer buffer, 
        int length
    ) => MemoryMarshal.CreateReadOnlySpan(
        reference: in Unsafe.As<TBuffer, TElement>(
            source: ref Unsafe.AsRef(in buffer)
        ), 
        length: length
    );

    /// <summary>
    /// Returns a writable reference at index elements from the buffer's start, counted in TElement
    /// units.
    /// </summary>
    internal static ref TElement ElementRefAt<TBuffer, TElement>(ref TBuffer buffer, int index) => ref Unsafe.Add(
        source: ref Unsafe.As<TBuffer, TElement>(ref buffer), 
        elementOffset: index
    );

    /// <summary>
    /// Raises SwitchExpressionException carrying the unmatched value.
    /// </summary>
    internal static void ThrowSwitchException(object value) => throw new global::System.Runtime.CompilerServices.SwitchExpressionException(value);
}
