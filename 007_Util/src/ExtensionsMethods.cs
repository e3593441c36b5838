/*
 * String, span, XML, date and StringBuilder helpers. Line-ending helpers build on one another: the
 * Windows form first normalises to LF so that existing CRLF pairs are not doubled, and
 * NormalizeLineEndingsAs picks between the two forms. The case-insensitive comparisons all use the
 * invariant culture, while title-casing and dates follow the current culture.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Dynamic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Xml;
using Util.Extensions;

namespace Util
{
    public static class ExtensionsMethods
    {
        /// <summary>
        /// TextInfo.ToTitleCase leaves words that are all upper case unchanged, so "hello WORLD"
        /// becomes "Hello WORLD".
        /// </summary>
        public static string ToTitleCase(this string str) => CultureInfo.CurrentCulture.TextInfo.ToTitleCase(str);

        /// <summary>
        /// Strings shorter than maxLength come back as they are, while longer ones are cut, so
        /// ("abcdef", 3) gives "abc".
        /// </summary>
        public static string ShortenedTo(this string str, int maxLength) => str.Length < maxLength ? str : str[..maxLength];

        /// <summary>
        /// The match is ordinal and case-sensitive, and an empty values sequence gives false.
        /// </summary>
        public static bool ContainsAnyOf(this string str, IEnumerable<string> values) => values.Any(str.Contains);

        /// <summary>
        /// Only CRLF pairs are replaced, so a lone CR stays in the text.
        /// </summary>
        public static string WithUnixLineEndings(this ReadOnlySpan<char> str) => str.ToString().Replace("\r\n", "\n");

        [return: NotNullIfNotNull(nameof(str))]
        public static string? WithUnixLineEndings(this string? str) => str?.Replace("\r\n", "\n");

        [return: NotNullIfNotNull(nameof(str))]
        public static string? WithWindowsLineEndings(this string? str) => str?.WithUnixLineEndings().Replace("\n", "\r\n");

        /// <summary>
        /// The sample decides the result: it gives Windows endings only when it contains CRLF, and
        /// Unix endings in every other case.
        /// </summary>
        public static string NormalizeLineEndingsAs(this string str, string strWithDesiredLineEndings) => strWithDesiredLineEndings.HasContent() && strWithDesiredLineEndings.Contains("\r\n") ? str.WithWindowsLineEndings() : str.WithUnixLineEndings();

        /// <summary>
        /// Each CR and LF splits separately, so "a\r\nb" gives "a", "" and "b".
        /// </summary>
        public static string[] Lines(this string str) => str.Split("\r\n".ToCharArray());

        /// <summary>
        /// Null or whitespace-only input comes back as it is. Otherwise only the first character is
        /// upper-cased, using the invariant culture, and the rest is left untouched.
        /// </summary>
        public static string Capitalize(this string str) => !string.IsNullOrWhiteSpace(str) ? string.Concat(str[0].ToString().ToUpperInvariant().AsSpan(), str.AsSpan(1)) : str;

        /// <summary>
        /// A missing attribute, or a null Attributes collection, passes null to the comparison.
        /// </summary>
        public static bool BoolAttribute(this XmlNode node, string name) => Helper.StrEqAnyI(node.Attributes?[name]?.Value, "true", "1");

        public static bool AsBool(this XmlNode node) => Helper.StrEqAnyI(node.InnerText, "true", "1");

        // for ReadOnlySpan<char> see the Span-versions below (these string versions allocate on each call due to the lambda).
        public static bool EqInsensitiveAnyOf(this string a, params string[] others) => others.Any(q => string.Equals(a, q, StringComparison.InvariantCultureIgnoreCase));
        /// <summary>
        /// The set is enumerated entry by entry, so its own comparer plays no part.
        /// </summary>
        public static bool EqInsensitiveAnyOf(this string a, HashSet<string> others) => others.Any(q => string.Equals(a, q, StringComparison.InvariantCultureIgnoreCase));

        /// <summary>
        /// A plain loop is used because a ReadOnlySpan cannot be captured by a lambda.
        /// </summary>
        public static bool EqInsensitiveAnyOf(this ReadOnlySpan<char> a, params string[] others)
        {
            foreach (var s in others)
            {
                if (a.Equals(s.AsSpan(), StringComparison.InvariantCultureIgnoreCase))
                    return true;
            }
            return false;
        }

        public static bool EqInsensitiveAnyOf(this ReadOnlySpan<char> a, HashSet<string> others)
        {
            foreach (var s in others)
            {
                if (a.Equals(s.AsSpan(), StringComparison.InvariantCultureIgnoreCase))
                    return true;
            }
            return false;
        }

        public static bool EqInsensitive(this ReadOnlySpan<char> a, ReadOnlySpan<char> b) => a.Equals(b, StringComparison.InvariantCultureIgnoreCase);
        public static bool EqInsensitive(this string a, ReadOnlySpan<char> b) => a.AsSpan().Equals(b, StringComparison.InvariantCultureIgnoreCase);

        /// <summary>
        /// A null b becomes empty memory, so it equals an empty a.
        /// </summary>
        public static bool EqInsensitive(this ReadOnlyMemory<char> a, string? b) => a.Span.Equals(b.AsMemory().Span, StringComparison.InvariantCultureIgnoreCase);
        /// <summary>
        /// A null a matches only a null b.
        /// </summary>
        public static bool EqInsensitive(this ReadOnlyMemory<char>? a, string? b) => a == null ? b == null : a.Value.Span.Equals(b.AsMemory().Span, StringComparison.InvariantCultureIgnoreCase);

        /// <summary>
        /// Every line, including empty and trailing ones, gets n spaces, and the lines are rejoined
        /// with Environment.NewLine, so ("a\nb", 2) gives "  a", a newline and "  b".
        /// </summary>
        public static string ShiftRight(this string text, int n)
        {
            var lines = text.Split(new[] { "\r\n", "\r", "\n" }, StringSplitOptions.None).ToList();
            return string.Join(Environment.NewLine, lines.Select(a => new string(' ', n) + a));
        }

        /// <summary>
        /// Null or empty input gives an empty string, and text shorter than length is returned
        /// whole, so ("abcdef", 2) gives "ef".
        /// </summary>
        public static string Right(this string value, int length)
        {
            if (string.IsNullOrEmpty(value)) value = string.Empty;
            else if (value.Length > length) value = value.Substring(value.Length - length, length);

            return value;
        }

        public static string ToLongDateStringWithoutDayOfWeek(this DateTime item)
        {
            try
            {
                // A day-first short date pattern selects "dd MMMM yyyy"; any other pattern selects
                // month first.
                string format = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.StartsWithSimple("dd") ? "dd MMMM yyyy" : "MMMM dd yyyy";
                return item.ToString(format);
            }
            catch
            {
                // Any formatting exception falls back to the culture's short date.
                return item.ToShortDateString();
            }
        }

        /// <summary>
        /// Property values are read once, at the time of the call, so later changes to obj do not
        /// show in the result. A null obj throws on GetType.
        /// </summary>
        public static object ToDynamic(this object obj)
        {
            IDictionary<string, object?> expando = new ExpandoObject();
            foreach (PropertyDescriptor? propDesc in TypeDescriptor.GetProperties(obj.GetType()))
            {
                expando.Add(propDesc.Name, propDesc.GetValue(obj));
            }

            return (ExpandoObject)expando;
        }

        /// <summary>
        /// The scan runs from the end, and -1 means the character is absent or the builder is
        /// empty.
        /// </summary>
        public static int LastIndexOf(this StringBuilder sb, char find)
        {
            for (var i = sb.Length - 1; i >= 0; --i)
            {
                if (find == sb[i])
                    return i;
            }

            return -1;
        }

        public static int LastLineLength(this StringBuilder sb)
        {
            var lastIndexOfNewline = sb.LastIndexOf('\n');

            // Counts the characters after the last LF: in "ab\ncde" the newline is at 2, so 6 - 1
            // - 2 = 3. With no LF the whole length is returned.
            return lastIndexOfNewline != -1 ? sb.Length - 1 - lastIndexOfNewline : sb.Length;
        }
    }
}
