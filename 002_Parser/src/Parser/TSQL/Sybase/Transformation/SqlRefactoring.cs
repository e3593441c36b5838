/*
 * Splices replacement strings into a copy of the text, working from the highest offset down so
 * that no edit shifts the ranges of edits not yet made.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Linq;
using System.Text;
using System.Data.SqlTypes;
using Parser.Base;
using Parser.Base.Interfaces;

namespace Parser.TSQL.Sybase.Transformation
{
    public static class SqlRefactoring
    {
		public static string Apply(string original, IEnumerable<(string replacement , TextRange range)> replacements)
		{
            // Edits with equal offsets are all kept; the longer range is applied first so a later insertion at that offset is not removed.
            var ordered = replacements.OrderByDescending(r => r, new OffsetComparer()).ThenByDescending(r => r.range.Length).ToList();
			var sb = new StringBuilder(original);
			foreach (var (replacement, range) in ordered)
			{
				var offset = range.Offset;
				// For "abcdef" with edits at offset 4 (length 1, "Y") and offset 1 (length 2,
				// "X"), the loop gives "abcdYf" then "aXdYf".
				sb.Remove(offset, range.Length);
				sb.Insert(offset, replacement);
			}
			return sb.ToString();
        }

		private sealed class OffsetComparer : IComparer<(string replacement, TextRange range)>
		{
            public int Compare((string replacement, TextRange range) a, (string replacement, TextRange range) b)
            {
                return a.range.Offset.CompareTo(b.range.Offset);
            }
        }
	}
}
