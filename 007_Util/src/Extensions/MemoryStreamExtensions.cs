/*
 * Copies the bytes of a MemoryStream up to its current position into an exactly sized array,
 * reading the stream's internal buffer through TryGetBuffer when it is publicly visible.
 */
using System.Runtime.CompilerServices;

namespace Util.Extensions;

/// <summary>
/// Provide performance-optimized extensions for <see cref="MemoryStream"/>.
/// </summary>
public static class MemoryStreamExtensions {
   /// <summary>
   /// Gets an array allocated specifically with the minimum amount of space required.
   /// To be used in performance-critical contexts after the stream position has been set to the latest/correct value.
   /// </summary>
   [MethodImpl(MethodImplOptions.AggressiveInlining)]
   public static byte[] ToArrayEfficient(this MemoryStream stream) {
      // Position, not Length, sets the size, so bytes past the current position are left out.
      int length = (int)stream.Position;
      var result = new byte[length];
      if (stream.TryGetBuffer(out ArraySegment<byte> segment)) {
         Buffer.BlockCopy(segment.Array!, segment.Offset, result, 0, length);
      } else {
         Buffer.BlockCopy(stream.ToArray(), 0, result, 0, length);
      }
      return result;
   }
}
