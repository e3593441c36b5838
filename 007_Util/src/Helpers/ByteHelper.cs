/*
 * Converts a size setting into a byte count by matching its unit suffix, parsing the number before
 * it and multiplying by powers of 1024; empty input gives null, one exact keyword gives
 * long.MaxValue, and anything else throws.
 */
using System.Diagnostics.CodeAnalysis;
using Util.Extensions;

namespace Util.Helpers;

/// <summary>
/// 字节助手类
/// </summary>
public static class ByteHelper
{
    /// <summary>
    /// 解析字节
    /// </summary>
    /// <exception cref="ArgumentException"></exception>
    [return: NotNullIfNotNull(nameof(item))]
    public static long? ParseBytes(string? item)
    {
        // Only null or empty input returns null; every other input either produces a value or
        // throws.
        if (item.IsNullOrEmpty()) return null;
        string value;
        // Two-character suffixes are tried first. The parsed number is cut to a whole value before
        // scaling, so "1.5" with this suffix gives 1 * 1024 = 1024.
        if (item.EndsWithSimple(EncryptedStrings.Get(-1262985653))) return (long)Convert.ToDouble((value = item).Substring(0, value.Length - 2)) * 1024L;
        if (item.EndsWithSimple(EncryptedStrings.Get(-1262931946))) return (long)Convert.ToDouble((value = item).Substring(0, value.Length - 2)) * 1024L * 1024L;
        if (item.EndsWithSimple(EncryptedStrings.Get(-1262991964))) return (long)Convert.ToDouble((value = item).Substring(0, value.Length - 2)) * 1024L * 1024L * 1024L;
        if (item.EndsWithSimple(EncryptedStrings.Get(-1262991937))) return (long)Convert.ToDouble((value = item).Substring(0, value.Length - 2)) * 1024L * 1024L * 1024L * 1024L;
        // One-character suffixes remove a single character and use the same multipliers as the
        // rules above.
        if (item.EndsWithSimple(EncryptedStrings.Get(-1262985662))) return (long)Convert.ToDouble((value = item).Substring(0, value.Length - 1)) * 1024L;
        if (item.EndsWithSimple(EncryptedStrings.Get(-1262940499))) return (long)Convert.ToDouble((value = item).Substring(0, value.Length - 1)) * 1024L * 1024L;
        if (item.EndsWithSimple(EncryptedStrings.Get(-1262991975))) return (long)Convert.ToDouble((value = item).Substring(0, value.Length - 1)) * 1024L * 1024L * 1024L;
        if (item.EndsWithSimple(EncryptedStrings.Get(-1262934250))) return (long)Convert.ToDouble((value = item).Substring(0, value.Length - 1)) * 1024L * 1024L * 1024L * 1024L;
        // The whole value is compared here, not its suffix, and the result stands for unlimited.
        if (item.EqualsSimple(EncryptedStrings.Get(-1262985638))) return long.MaxValue;
        // The rejected input is included in the message.
        throw new ArgumentException(EncryptedStrings.Get(-1262985302) + item + EncryptedStrings.Get(-1262941317));
    }
}
