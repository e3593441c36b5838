/*
 * Combines bytes into a uint in little-endian order, so [0x01, 0x02] gives 0x0201, which is 513,
 * and reads 16 bytes as a Guid in the order its text is written.
 */
using System.Runtime.CompilerServices;

namespace Util.Extensions;

public static class ByteArrayExtensions
{
    public static uint? ToUInt32(this byte[] byteArray)
    {
        if (byteArray == null)
            return null;

        var i = 0;
        uint uIntValue = 0;

        foreach (var byteValue in byteArray)
        {
            var extendedByteValue = (uint)byteValue;

            extendedByteValue <<= (8 * i);

            uIntValue += extendedByteValue;

            // After every fourth byte the shift restarts at 0, so [1, 0, 0, 0, 2] gives 3, and an
            // empty array gives 0.
            i = i == 3 ? 0 : i + 1;
        }

        return uIntValue;
    }

    /// <summary>
    /// The Guid whose text shows the bytes in their own order (big-endian, as Oracle's RAW(16) and
    /// the RFC write it): 00112233-4455-6677-8899-AABBCCDDEEFF for the bytes 00 11 22 ... FF.
    /// </summary>
    public static Guid AsGuidNaturalOrder(this byte[] byteArray)
    {
        return new Guid(byteArray, bigEndian: true);
    }
}
