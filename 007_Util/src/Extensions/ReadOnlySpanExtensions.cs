/*
 * Parses hex text into bytes two characters at a time, with HexToChar giving each character's
 * value, and runs an action over each element of a span before returning it.
 */
using System.Runtime.CompilerServices;

namespace Util.Extensions;

/// <summary>
/// ReadOnlySpan的扩展方法
/// </summary>
public static class ReadOnlySpanExtensions {
   /// <summary>
   /// Converts a hexadecimal string (represented as a character span) into a byte array.
   /// </summary>
   /// <param name="item">The hexadecimal string as a <see cref="ReadOnlySpan{T}"/> of characters.</param>
   public static byte[]? ToByteArray(this ReadOnlySpan<char> item) {
      if (item.Length == 0)
         return null;
      // An odd length drops the final character: five characters yield two bytes.
      var bytes = new byte[item.Length >> 1];
      for (int i = 0; i < item.Length >> 1; ++i) {
         bytes[i] = (byte)((HexToChar(item[i << 1]) << 4) + (HexToChar(item[(i << 1) + 1])));
      }
      return bytes;
   }
   /// <summary>
   /// Executes an action for each item.
   /// </summary>
   /// <param name="items">The items.</param>
   /// <param name="action">The action to run for each item.</param>
   /// <returns>The inputted items.</returns>
   public static ReadOnlySpan<T> ForEach<T>(this ReadOnlySpan<T> items, Action<T> action) {
      foreach (var item in items) {
         action(item);
      }
      return items;
   }
   internal static int HexToChar(char c) {
      var value = (int)c;
      // The amount subtracted depends on the range of the character code: '7' (code 55) gives 55
      // minus 48, which is 7, and 'b' (code 98) gives 98 minus 87, which is 11.
      return value - (value < 58 ? 48 : value < 97 ? 55 : 87);
   }
}
