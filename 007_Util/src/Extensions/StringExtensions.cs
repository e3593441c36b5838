/*
 * Lenient, null-tolerant string helpers. Most comparisons and searches are ordinal and ignore
 * case. Null inputs give false, -1, null or an empty array instead of throwing, and the parsing
 * methods return a fallback on failure. Boolean parsing shares one frozen, case-insensitive table
 * of yes/no words, enum parsing reads EnumMemberAttribute and EnumMemberFallbackAttribute through
 * reflection, and the custom Replace finds matches with IndexOf and builds the result in a
 * StringBuilder.
 */
using System.Collections.Frozen;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.Serialization;
using System.Text;
using Util.Attributes;

using static System.StringComparison;

namespace Util.Extensions;

[DebuggerStepThrough]
public static class StringExtensions
{
    /// <summary>
    /// Keys ignore case, so "YES", "Yes" and "yes" all map to true; the table is frozen once when
    /// the type loads and cannot change afterwards.
    /// </summary>
    private static readonly FrozenDictionary<string, bool> _booleanStrings =
        new Dictionary<string, bool>(StringComparer.OrdinalIgnoreCase)
        {
            ["1"] = true,
            ["0"] = false,
            ["true"] = true,
            ["false"] = false,
            ["yes"] = true,
            ["no"] = false,
            ["y"] = true,
            ["n"] = false,
            ["on"] = true,
            ["off"] = false,
            ["enable"] = true,
            ["enabled"] = true,
            ["disable"] = false,
            ["disabled"] = false,
            ["u"] = true,
        }
        .ToFrozenDictionary(StringComparer.OrdinalIgnoreCase);

    /// <summary>
    /// Indicates whether the specified string is null or zero length.
    /// </summary>
    /// <param name="item">The string to test.</param>
    /// <returns><see langword="true"/> if <paramref name="item" /> is null or an empty string (""); otherwise, <see langword="false"/>.</returns>
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    public static bool IsNullOrEmpty([System.Diagnostics.CodeAnalysis.NotNullWhen(false)] this string? item)
    {
        return item == null || item.Length == 0;
    }

    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    public static bool IsNullOrWhiteSpace([System.Diagnostics.CodeAnalysis.NotNullWhen(false)] this string? item)
    {
        return string.IsNullOrWhiteSpace(item);
    }

    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    public static bool HasContent([System.Diagnostics.CodeAnalysis.NotNullWhen(true)] this string? item)
    {
        return !string.IsNullOrWhiteSpace(item);
    }

    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    public static string? NullIfEmpty(this string? item)
    {
        return string.IsNullOrWhiteSpace(item) ? null : item;
    }

    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    public static string? NullIfWhiteSpace(this string? item)
    {
        return string.IsNullOrWhiteSpace(item) ? null : item;
    }

    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    public static bool EqualsSimple(this string? string1, string? string2)
    {
        // Ordinal and case-insensitive; two nulls count as equal.
        return string.Equals(string1, string2, OrdinalIgnoreCase);
    }

    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    public static bool EqualsSimple(this string? string1, object? item)
    {
        // Compares against the object's ToString text, so 5 equals "5"; a null object compares as
        // a null string.
        return string.Equals(string1, item?.ToString(), OrdinalIgnoreCase);
    }

    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    public static bool EqualsAnySimple(this string? item, IEnumerable<string>? items)
    {
        // A null list gives false; a null item matches a null entry in the list.
        return items?.Any(a => EqualsSimple(a, item)) == true;
    }

    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    public static bool EqualsAnySimple(this string? item, params string[]? items)
    {
        return items?.Any(a => EqualsSimple(a, item)) == true;
    }

    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    public static bool ContainsSimple(this string? item, string? substring)
    {
        // An empty substring is found at index 0, so any non-null text contains it.
        return item != null && substring != null && item.IndexOf(substring, OrdinalIgnoreCase) > -1;
    }

    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    public static bool ContainsSimple(this string? item, params char[]? items)
    {
        // True when any one of the characters occurs, ignoring case; an empty array gives false.
        return item != null && items != null && items.Any(a => item.IndexOf(a, OrdinalIgnoreCase) > -1);
    }

    public static bool StartsWithSimple([System.Diagnostics.CodeAnalysis.NotNullWhen(true)] this string? item, string? substring)
    {
        return item != null && substring != null && item.StartsWith(substring, OrdinalIgnoreCase);
    }

    public static bool StartsWithSimple([System.Diagnostics.CodeAnalysis.NotNullWhen(true)] this string? item, char? character)
    {
        return item != null && character.HasValue && item.StartsWith(character.Value);
    }

    public static bool EndsWithSimple([System.Diagnostics.CodeAnalysis.NotNullWhen(true)] this string? item, string? substring)
    {
        return item != null && substring != null && item.EndsWith(substring, OrdinalIgnoreCase);
    }

    public static bool EndsWithSimple([System.Diagnostics.CodeAnalysis.NotNullWhen(true)] this ReadOnlySpan<char> item, string? substring)
    {
        return substring != null && item.EndsWith(substring.AsSpan(), OrdinalIgnoreCase);
    }

    /// <summary>
    /// Each suffix goes through the null-safe string overload, so a null item gives false for every
    /// entry; a null array gives false.
    /// </summary>
    public static bool EndsWithSimple([System.Diagnostics.CodeAnalysis.NotNullWhen(true)] this string? item, params string[]? substrings)
    {
        return substrings?.Any(a => item.EndsWithSimple(a)) == true;
    }

    public static bool EndsWithSimple([System.Diagnostics.CodeAnalysis.NotNullWhen(true)] this string? item, char? character)
    {
        return item != null && character.HasValue && item.EndsWith(character.Value);
    }

    public static int IndexOfSimple(this string? item, string? substring)
    {
        // Empty text or an empty substring gives -1, where string.IndexOf returns 0 for an empty
        // substring; a substring longer than the text is rejected before any search.
        return item.IsNullOrEmpty() == false && substring.IsNullOrEmpty() == false && item.Length >= substring!.Length ? item!.IndexOf(substring!, OrdinalIgnoreCase) : -1;
    }

    public static int IndexOfSimple(this string? item, char? character)
    {
        return item.IsNullOrEmpty() == false && character.HasValue ? item!.IndexOf(character!.Value, OrdinalIgnoreCase) : -1;
    }

    public static string? Join(this IEnumerable<string>? strings, string separator = ", ")
    {
        // A null sequence gives null rather than an empty string; the default separator turns
        // ["a", "b"] into "a, b".
        return strings == null ? null : string.Join(separator, strings);
    }

    public static string? Join(this IEnumerable<string>? strings, char separator)
    {
        return strings == null ? null : string.Join(separator, strings);
    }

    public static string? AppendNullable(this string? item, string? sufix)
    {
        // The result is null only when both parts are null; otherwise a null part counts as empty,
        // so null plus "x" gives "x".
        return item == null && sufix == null ? null : item + sufix;
    }

    public static string? InsertSimple(this string? item, int startIndex, string? value)
    {
        // startIndex may equal the length, which appends at the end; a null value or an index past
        // the end returns the text unchanged.
        return value != null && item?.Length >= startIndex
            ? item.Insert(startIndex, value)
            : item;
    }

    /// <summary>
    /// Converts a string to a specified enum type.
    /// </summary>
    /// <typeparam name="T">The enum type to convert to.</typeparam>
    /// <param name="value">The string value to convert.</param>
    /// <param name="fallback">The value returned when the string is empty or doesn't match any enum value.</param>
    /// <returns>The converted enum value, or <paramref name="fallback"/>.</returns>
    public static T ToEnum<T>(this string? value, T fallback = default) where T : System.Enum
    {
        // Early null and empty check
        if (value.IsNullOrEmpty())
        {
            // When the caller passes no fallback, it is the enum's zero value.
            return fallback;
        }

        var enumType = typeof(T);
        // Public static fields are the enum's named members in declaration order, so the first
        // member that matches wins.
        var fields = enumType.GetFields(System.Reflection.BindingFlags.Static | System.Reflection.BindingFlags.Public);

        // First try to match with EnumMember attribute
        foreach (var field in fields)
        {
            // A member with EnumMemberAttribute is matched only by that attribute's Value and its
            // field name is ignored, so [EnumMember(Value = "in-progress")] InProgress matches
            // "IN-PROGRESS" but not "InProgress".
            EnumMemberAttribute? enumMemberAttribute = Attribute.GetCustomAttribute(field, typeof(EnumMemberAttribute)) as EnumMemberAttribute;

            if (enumMemberAttribute != null)
            {
                if (enumMemberAttribute.Value.EqualsSimple(value))
                {
                    return (T)field.GetValue(null)!;
                }
            }
            else if (field.Name.EqualsSimple(value))
            {
                return (T)field.GetValue(null)!;
            }
        }

        // This second pass runs only when no name or EnumMember value matched, so alternative
        // spellings never override a primary match.
        foreach (var field in fields)
        {
            EnumMemberFallbackAttribute? fallbackAttribute = Attribute.GetCustomAttribute(field, typeof(EnumMemberFallbackAttribute)) as EnumMemberFallbackAttribute;

            // value cannot be null here because of the early return above.
            if (fallbackAttribute != null && fallbackAttribute.StringValuesFallback.Contains(value!))
            {
                return (T)field.GetValue(null)!;
            }
        }

        // Reached only when neither pass matched; the miss is passed to Helper.DebugLog before the
        // fallback is returned.
        Helper.DebugLog($"Failed to convert the value '{value}' in a valid value of {typeof(T).Name}");

        return fallback;
    }

    /// <summary>
    /// Converts a string to int, ignoring all exceptions
    /// </summary>
    /// <returns>Converted integer</returns>
    public static int? ToNullableIntegerSafe(this string? value)
    {
        // int.TryParse uses the current culture and integer style, so "12" gives 12, while "12.5"
        // or "abc" give null.
        return value == null ? null : int.TryParse(value, out var result) ? result : null;
    }

    /// <summary>
    /// Converts a string to int, ignoring all exceptions. It'll always return 0 if exceptions raise.
    /// </summary>
    /// <returns>Converted integer</returns>
    public static int ToIntegerSafe(this string? value)
    {
        // Parses the same way as above, but null and every failure give 0, so a parsed "0" and a
        // failure look alike.
        return value == null ? 0 : int.TryParse(value, out int result) ? result : 0;
    }

    /// <summary>
    /// Converts given string to a byte array.
    /// </summary>
    public static byte[]? ToByteArray(this string? item)
    {
        return item?.AsSpan().ToByteArray();
    }

    public static Stream ToStream(this string? value)
    {
        return value.ToStream(Encoding.UTF8);
    }

    /// <summary>
    /// Converts the given string to an IO.Stream with the given encoding
    /// </summary>
    /// <param name="value">The string value</param>
    /// <param name="encoding">The encoding, i.e., Encoding.UTF8</param>
    public static Stream ToStream(this string? value, Encoding encoding)
    {
        // A null string becomes an empty stream; the stream starts at position 0 and holds only
        // the encoded bytes, with no preamble.
        return new MemoryStream(encoding.GetBytes(value ?? string.Empty));
    }

    public static bool TryParseBoolean(this string? value, out bool result)
    {
        if (value == null)
        {
            result = false;
            return false;
        }

        // A single "1" or "0" is answered directly, without the dictionary lookup; other single
        // letters such as "y" still go to the table.
        if (value.Length == 1)
        {
            if (value[0] == '1') { result = true; return true; }
            if (value[0] == '0') { result = false; return true; }
        }

        // On a miss, TryGetValue sets result to false and returns false; surrounding spaces are
        // not trimmed, so " yes" fails here.
        return _booleanStrings.TryGetValue(value, out result);
    }

    public static bool? ToNullableBoolean(this string? value)
    {
        // Tries the table first and then bool.TryParse, which also accepts "true" or "false"
        // surrounded by whitespace; if both fail the answer is null, so "maybe" gives null.
        return value.TryParseBoolean(out var result) || bool.TryParse(value, out result) ? result : null;
    }

    [return: System.Diagnostics.CodeAnalysis.NotNullIfNotNull("item")]
    public static string? LimitLength(this string? item, int lengthLimit)
    {
        // A negative limit leaves the text unchanged; "abcdef" with 3 gives "abc".
        return lengthLimit < 0 || item == null || item.Length <= lengthLimit ? item : item[..lengthLimit];
    }

    public static string[] SplitSimple(this string? item, char separator)
    {
        // Entries are trimmed and then empty ones are dropped, so " a, ,b " split on ',' gives
        // ["a", "b"]; null gives an empty array.
        return item?.Split(separator, StringSplitOptions.TrimEntries | StringSplitOptions.RemoveEmptyEntries) ?? [];
    }

    public static string[] SplitSimple(this string? item, string separator)
    {
        return item?.Split(separator, StringSplitOptions.TrimEntries | StringSplitOptions.RemoveEmptyEntries) ?? [];
    }

    public static string[] SplitSimple(this string? item, string[] separators)
    {
        return item?.Split(separators, StringSplitOptions.TrimEntries | StringSplitOptions.RemoveEmptyEntries) ?? [];
    }

    /// <summary>
    /// Drops count characters from the end; when count reaches or passes the length the result is
    /// null, not "", so "abc" with 3 gives null and with 1 gives "ab".
    /// </summary>
    public static string? RemoveLast(this string? item, int count = 1) => item == null || count >= item.Length ? null : item[..^count];

    [return: System.Diagnostics.CodeAnalysis.NotNullIfNotNull("item")]
    [return: System.Diagnostics.CodeAnalysis.NotNullIfNotNull("newValue")]
    public static string? ReplaceSimple(this string? item, string? oldValue, string? newValue)
    {
        // A null oldValue returns the text unchanged. Otherwise the instance method string.Replace
        // with a StringComparison is called, because instance methods take precedence over the
        // extension below.
        return oldValue == null ? item : item?.Replace(oldValue, newValue, OrdinalIgnoreCase);
    }

    public static string? Replace(this string? item, string? oldValue, string? newValue, StringComparison comparisonType)
    {
        // Empty text or an empty search value returns the text unchanged, so IndexOf never
        // searches for an empty value, which would match at every position.
        if (string.IsNullOrEmpty(item)) { return item; }
        if (string.IsNullOrEmpty(oldValue)) { return item; }

        StringBuilder result = new StringBuilder(item.Length);
        int start = 0;
        int index;
        int gap;
        // A null or empty newValue turns the call into removing every match.
        bool needsReplacement = !string.IsNullOrEmpty(newValue);

        // Each search resumes just past the previous match, so matches never overlap. For example,
        // "aXbxc" with "x" replaced by "-" ignoring case: the match at 1 copies "a" and "-", start
        // becomes 2; the match at 3 copies "b" and "-", start becomes 4; the tail "c" then gives
        // "a-b-c".
        while ((index = item.IndexOf(oldValue, start, comparisonType)) != -1)
        {
            gap = index - start;

            if (gap != 0)
            {
                result.Append(item, start, gap);
            }

            if (needsReplacement)
            {
                result.Append(newValue);
            }

            start = index + oldValue.Length;

            // A match that ends at the last character returns here, so no empty tail is appended.
            if (start == item.Length)
            {
                return result.ToString();
            }
        }

        // Copies whatever follows the last match, or the whole text when nothing matched.
        gap = item.Length - start;

        result.Append(item, start, gap);

        return result.ToString();
    }

    public static string? SubstringLeft(this string? item, int maxLength)
    {
        // Keeps at most maxLength leading characters, so "abcdef" with 3 gives "abc"; shorter text
        // comes back as it is.
        return item != null && item.Length > maxLength ? item.Substring(0, maxLength) : item;
    }

    public static string? SubstringRight(this string? item, int startAt)
    {
        // Returns the text from startAt onward; startAt equal to the length gives "", and a larger
        // value returns the whole text unchanged.
        return item != null && item.Length >= startAt ? item.Substring(startAt) : item;
    }

    [return: System.Diagnostics.CodeAnalysis.NotNullIfNotNull("item")]
    public static string? SubstringBound(this string? item, char leftBound = '(', char rightBound = ')')
    {
        if (item == null) return item;

        // With no left bound, IndexOf gives -1, so extraction starts at 0; "f(x)" gives leftPos 2
        // and rightPos 3, hence "x".
        int leftPos = Math.Max(0, item.IndexOf(leftBound) + 1);
        int rightPos = item.IndexOf(rightBound) is var pos && pos == -1 ? item.Length : pos;

        return item = item.Substring(leftPos, rightPos - leftPos);
    }

    public static int GetHashCodeStable(this string? item)
    {
        int hash1, hash2, length;

        // Null and empty text both hash to 0.
        if (item == null || item.Length <= 0)
        {
            return 0;
        }
        else
        {
            // Keeps two running hashes, one over even positions and one over odd positions; each
            // step multiplies by 33 (shift by 5 plus itself) and XORs in the character. Unlike
            // string.GetHashCode, the result is the same in every process run.
            hash1 = hash2 = 5381;
            length = item.Length;

            // A '\0' character ends hashing, so characters after it do not affect the result; for
            // an odd length, the break stops the loop before it reads past the end.
            for (int index = 0; index < length && item[index] != 0; index += 2)
            {
                hash1 = ((hash1 << 5) + hash1) ^ item[index];

                if (index == length - 1 || item[index + 1] == 0) break;

                hash2 = ((hash2 << 5) + hash2) ^ item[index + 1];
            }

            // The odd-position hash is scaled and added to the even one; in the default unchecked
            // context, overflow wraps instead of throwing.
            return hash1 + (hash2 * 1566083941);
        }
    }

    public static string? Sanitized([System.Diagnostics.CodeAnalysis.NotNullIfNotNull("name")] this string? name)
    {
        // Removes every round, square and angle bracket, so "List<int>(a)" gives "Listinta".
        return name?.Replace(")", string.Empty)
            .Replace("(", string.Empty)
            .Replace("]", string.Empty)
            .Replace("[", string.Empty)
            .Replace(">", string.Empty)
            .Replace("<", string.Empty);
    }

    public static string DoubleParenEnclosed(this string name)
    {
        // Wraps the name in one pair of square brackets, so "x" gives "[x]".
        return $"[{name}]";
    }

    /// <summary>
    /// Formats the text with the arguments in the invariant culture, as string.Format does; null
    /// stays null.
    /// </summary>
    [return: System.Diagnostics.CodeAnalysis.NotNullIfNotNull("format")]
    public static string? FormatString(this string? format, params object?[] args)
    {
        return format == null ? null : string.Format(System.Globalization.CultureInfo.InvariantCulture, format, args);
    }

    /// <summary>
    /// True when the whole text is a whole number (invariant culture, sign allowed, no spaces).
    /// </summary>
    public static bool IsInteger([System.Diagnostics.CodeAnalysis.NotNullWhen(true)] this string? item)
    {
        return long.TryParse(item, System.Globalization.NumberStyles.AllowLeadingSign, System.Globalization.CultureInfo.InvariantCulture, out _);
    }

    /// <summary>
    /// True for one address of the form local@domain.tld (what MailAddress reads as exactly that
    /// address, with a dot in the domain).
    /// </summary>
    public static bool IsValidEmail([System.Diagnostics.CodeAnalysis.NotNullWhen(true)] this string? item)
    {
        return item != null
            && System.Net.Mail.MailAddress.TryCreate(item.Trim(), out var address)
            && address.Address == item.Trim()
            && address.Host.Contains('.');
    }

    /// <summary>
    /// Spells the German umlauts and sharp s with plain letters, so "Größe" gives "Groesse".
    /// </summary>
    [return: System.Diagnostics.CodeAnalysis.NotNullIfNotNull("item")]
    public static string? RemoveUmlauts(this string? item)
    {
        return item?.Replace("ä", "ae").Replace("ö", "oe").Replace("ü", "ue")
            .Replace("Ä", "Ae").Replace("Ö", "Oe").Replace("Ü", "Ue")
            .Replace("ß", "ss");
    }

    public static string Repeat(this string item, int count)
    {
        // Concatenates count copies, so "ab" with 3 gives "ababab" and with 0 gives ""; a negative
        // count makes Enumerable.Repeat throw.
        return string.Concat(Enumerable.Repeat(item, count));
    }
}
