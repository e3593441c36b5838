/*
 * Encodes text for archive cells and decodes it back. A static table built once maps every code
 * point up to 0x9F to its replacement, and EncodeSiardValue walks the string through that table
 * while tracking spaces, so that leading, repeated and trailing blanks are written as character
 * escapes.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;
using Util.Extensions;

namespace Meta.Databases.Siard
{
	public static partial class SiardStringExtensions
	{
		/// <summary>
		/// Indexed directly by code point 0 to 0x9F; the constructor first fills it with identity
		/// entries, then overwrites the control ranges and the backslash; quote, ampersand,
		/// apostrophe and angle brackets are left to the XML writer, which escapes them.
		/// </summary>
		static readonly string[] CharDictionary;

		static SiardStringExtensions()
		{
			CharDictionary = new string[160];

			for (var i = 0; i <= 0x9F; i++)
			{
				CharDictionary[i] = new string((char)i, 1);
			}

			// Control codes 0x00 to 0x1F and 0x7F to 0x9F become \u00 followed by two hex digits, so
			// a tab (0x09) is stored as \u0009.
			for (var i = 0; i <= 0x1F; i++)
			{
				CharDictionary[i] = $"\\u00{i:X2}";
			}

			for (var i = 0x7F; i <= 0x9F; i++)
			{
				CharDictionary[i] = $"\\u00{i:X2}";
			}

			CharDictionary[0x5C] = "\\u005C";
		}

		public static StringBuilder EncodeSiardValue(this string value)
		{
			// Starting as true makes a leading space be written as an escape; lastBlankPos
			// remembers where the latest literal space went, so a trailing one can be swapped at
			// the end. Example: "a  b " gives "a \u0020b\u0020".
			var lastCharIsBlank = true;
			var lastBlankPos = -1;
			StringBuilder sb = new(value.Length + 100);
			foreach (var t in value)
			{
				int ch = t;

				if (ch <= 0x009F && ch != 0x20)
				{
					sb.Append(CharDictionary[ch]);
					lastCharIsBlank = false;
					continue;
				}

				if (ch == 0x20 && lastCharIsBlank)
				{
					sb.Append("\\u0020");
					continue;
				}

				sb.Append(t);
				lastCharIsBlank = ch == 0x20;
				if (lastCharIsBlank)
				{
					lastBlankPos = sb.Length - 1;
				}
			}

			// There is nothing to swap when the last character is not a literal space or no
			// literal space was ever written.
			if (!lastCharIsBlank || lastBlankPos <= 0) return sb;

			sb.Remove(lastBlankPos, 1);
			sb.Insert(lastBlankPos, "\\u0020");

			return sb;
		}

        public static string IfEmptyOrWhitespace(this string input, string defaultValue)
        {
            if (!string.IsNullOrWhiteSpace(input))
                return input;
            return defaultValue;
        }

        [GeneratedRegex("([ ])\\1+", RegexOptions.Compiled, 1000)]
        private static partial Regex MultiSpaceRegEx();

        private static void _sanitizemultispaces(ref string value)
		{
			// html encode multiple spaces
            value = MultiSpaceRegEx().Replace(value, match =>
                match.Groups[1].Value != string.Empty
                    ? "&#x20;".Repeat(match.Length)
                    : match.Value);
        }

		private static void _replacecontrolchars(int start, int end, ref string value)
		{
			for (var i = start; i <= end; i++)
			{
				value = value.Replace(Convert.ToChar(i).ToString(), $"#{i:X2}");
			}
		}

		/// <summary>
		/// Reverses the uppercase-X references shown and &amp;amp;, then applies Regex.Unescape.
		/// Null stays null, and any exception, such as Regex.Unescape rejecting a dangling
		/// backslash, yields the text as it stood before unescaping.
		/// </summary>
		public static string DecodeSiard(this string value)
        {
			try
			{
				if (value is null) return null;
				value = value
					.Replace("&#X09;", "\t")
					.Replace("&#X0A;", "\n")
					.Replace("&#X0D;", "\r")
					.Replace("&#X20;", " ")
					.Replace("&amp;", "&");

				return Regex.Unescape(value);
			}
			catch { }

			return value;
        }
	}
}
