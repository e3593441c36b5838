/*
 * Converts identifiers between casings, building everything on ToSnakeCase. ToPascalSnake
 * capitalises each snake segment, ToPascalCase removes the underscores from that result,
 * ToCamelCase lowers its first letter, and ToScreamingSnake uppercases the snake form. Every
 * method returns null or empty input unchanged.
 */
using System.Runtime.CompilerServices;
using System.Text.RegularExpressions;
using Util;
using Util.Extensions;

namespace Meta.Extensions;

public static class CasingExtensions
{
	/// <summary>
	/// Inserts an underscore between a lowercase letter or digit and a capital, and before the last
	/// capital of an acronym that is followed by a lowercase letter, so HTMLParser becomes
	/// HTML_Parser. A match running longer than one second throws a timeout exception.
	/// </summary>
	private static readonly Regex _camelWordBoundaryRegex = new Regex(
		"(?<=[a-z0-9])(?=[A-Z])|(?<=[A-Z])(?=[A-Z][a-z])",
		RegexOptions.Compiled,
		System.TimeSpan.FromSeconds(1));

	public static string ToSnakeCase(this string value)
	{
		if (value.IsNullOrEmpty())
			return value;

		var camelSplit = _camelWordBoundaryRegex.Replace(value, "_");
		var sb = new System.Text.StringBuilder(camelSplit.Length);
		bool previousUnderscore = false;
		char previousChar = '\0';

		for (int i = 0; i < camelSplit.Length; i++)
		{
			char c = camelSplit[i];

			if (char.IsUpper(c))
			{
				if (i > 0 && ((char.IsLower(previousChar) || char.IsDigit(previousChar)) && !previousUnderscore ||
				              char.IsUpper(previousChar) && i + 1 < camelSplit.Length && char.IsLower(camelSplit[i + 1]) && !previousUnderscore))
					sb.Append('_');

				sb.Append(char.ToLowerInvariant(c));
				previousUnderscore = false;
			}
			else if (c == '_')
			{
				// Runs of underscores collapse to one, so a__b becomes a_b.
				if (!previousUnderscore)
				{
					sb.Append('_');
					previousUnderscore = true;
				}
			}
			else
			{
				sb.Append(c);
				previousUnderscore = false;
			}

			previousChar = c;
		}

		// Trailing underscores are trimmed but leading ones stay. An input made only of
		// underscores, such as ___, trims to empty and returns a single underscore.
		var result = sb.ToString().TrimEnd('_');
		return string.IsNullOrEmpty(result) ? "_" : result;
	}

	public static string ToPascalSnake(this string value)
	{
		if (value.IsNullOrEmpty())
			return value;

		string[] parts = value.ToSnakeCase().Split('_');

		for (int i = 0; i < parts.Length; i++)
		{
			string part = parts[i];
			// Empty segments come from a leading underscore. They stay empty, so _x becomes _X
			// here and X after ToPascalCase.
			if (part.Length == 0)
				continue;

			char[] chars = part.ToCharArray();

			chars[0] = char.ToUpperInvariant(chars[0]);

			parts[i] = new string(chars);
		}

		return parts.Length == 0 ? "_" : string.Join("_", parts);
	}

	public static string ToCamelCase(this string value)
	{
		if (value.IsNullOrEmpty())
			return value;

		string pascal = value.ToPascalCase();

		if (pascal.Length == 0)
			return pascal;

		char[] chars = pascal.ToCharArray();

		chars[0] = char.ToLowerInvariant(chars[0]);

		return new string(chars);
	}

	public static string ToPascalCase(this string value)
	{
		if (value.IsNullOrEmpty())
			return value;

		// For example, orderId becomes order_id, then Order_Id, then OrderId.
		return value.ToPascalSnake().Replace("_", string.Empty);
	}

	public static string ToScreamingSnake(this string value)
	{
		if (value.IsNullOrEmpty())
			return value;

		return value.ToSnakeCase().ToUpperInvariant();
	}

}
