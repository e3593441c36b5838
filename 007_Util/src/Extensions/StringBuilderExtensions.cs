/*
 * Null-safe checks and in-place edits for StringBuilder: emptiness and whitespace tests, trimming,
 * cutting a tail, and a case-insensitive suffix test. The trim and removal methods change the
 * builder passed in and return that same instance, or null, so calls can be chained. Trim simply
 * runs TrimStart and then TrimEnd on one builder.
 */
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Text;

namespace Util.Extensions;

[DebuggerStepThrough]
public static class StringBuilderExtensions
{
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    public static bool IsNullOrEmpty([System.Diagnostics.CodeAnalysis.NotNullWhen(false)] this StringBuilder? item)
    {
        // A null builder makes the lifted comparison null, and null != true is true, so both null
        // and zero length give true.
        return item?.Length > 0 != true;
    }

    public static bool IsNullOrWhiteSpace([System.Diagnostics.CodeAnalysis.NotNullWhen(false)] this StringBuilder? item)
    {
        if (item == null) return true;

        for (int i = 0; i < item.Length; i++)
        {
            if (!char.IsWhiteSpace(item[i])) return false;
        }

        return true;
    }

    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    public static bool HasContent([System.Diagnostics.CodeAnalysis.NotNullWhen(true)] this StringBuilder? item)
    {
        return !item.IsNullOrWhiteSpace();
    }

    public static StringBuilder? Trim(this StringBuilder? sb)
    {
        // TrimStart edits the builder in place, so its return value is not needed here.
        sb.TrimStart();
        return sb.TrimEnd();
    }

    [return: System.Diagnostics.CodeAnalysis.NotNullIfNotNull("sb")]
    public static StringBuilder? TrimStart(this StringBuilder? sb)
    {
        if (sb == null || sb.Length == 0) return sb;

        int start = 0;

        // Counts the leading whitespace first, so that one Remove call shifts the rest once rather
        // than once per character.
        for (; start < sb.Length; start++)
        {
            if (!char.IsWhiteSpace(sb[start])) break;
        }

        if (start > 0) sb.Remove(0, start);

        return sb;
    }

    [return: System.Diagnostics.CodeAnalysis.NotNullIfNotNull("sb")]
    public static StringBuilder? TrimStart(this StringBuilder? sb, char trimChar)
    {
        if (sb == null || sb.Length == 0) return sb;

        int start = 0;

        for (; start < sb.Length; start++)
        {
            if (sb[start] != trimChar) break;
        }

        if (start > 0) sb.Remove(0, start);

        return sb;
    }

    [return: System.Diagnostics.CodeAnalysis.NotNullIfNotNull("sb")]
    public static StringBuilder? TrimEnd(this StringBuilder? sb)
    {
        if (sb == null || sb.Length == 0) return sb;

        int end = sb.Length - 1;

        for (; end >= 0; end--)
        {
            if (!char.IsWhiteSpace(sb[end])) break;
        }

        // Setting Length truncates the builder; all-whitespace text leaves end at -1, so Length
        // becomes 0.
        if (end < sb.Length - 1) sb.Length = end + 1;

        return sb;
    }

    [return: System.Diagnostics.CodeAnalysis.NotNullIfNotNull("sb")]
    public static StringBuilder? RemoveLast(this StringBuilder? sb, int length)
    {
        if (sb == null || sb.Length == 0 || length <= 0) return sb;

        // A length at or above the current size clears the builder, e.g. "abc" with 5 gives "".
        sb.Length = sb.Length <= length ? 0 : sb.Length - length;

        return sb;
    }

    public static bool EndsWithSimple(this StringBuilder? sb, string? item)
    {
        // An empty suffix gives false here, which differs from string.EndsWith.
        if (sb == null || sb.Length == 0 || item == null || item.Length == 0 || sb.Length < item.Length)
        {
            return false;
        }

        int i = sb.Length - 1;

        for (int j = item.Length - 1; j >= 0; j--)
        {
            // Walks both texts backwards and compares uppercased characters, so "Hello" ends with
            // "LO".
            if (char.ToUpper(sb[i]) != char.ToUpper(item[j]))
            {
                return false;
            }

            i--;
        }

        return true;
    }
}
