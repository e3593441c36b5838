/*
 * Splits one logical CSV record into fields in a single pass over its characters, tracking whether
 * the current field is inside quotes. How an inner quote is written follows the quoting setting: a
 * doubled quote or a backslash escape yields a literal quote. The returned status tells the caller
 * whether the text ended inside an open quote, so it can append the next physical line and parse
 * the whole text again.
 */
using System.Text;

namespace MetaAdapter.Dbs.Csv.NativeCsv;

public static class CsvRecord
{
    /// <summary>
    /// Parses a csv record; So splits fields by the delimiter and handles double quotation wrappers and inner double quotation marks depending on the settings.
    /// </summary>
    /// <param name="line">Line that should be parsed into fields.</param>
    /// <param name="delimiter">Csv delimiter (Default: ',' or ';')</param>
    /// <param name="quoting">The method how inner quotation marks should be handled</param>
    /// <returns><see cref="CsvRecordStatus.Invalid"/> if line is empty; <see cref="CsvRecordStatus.Incomplete"/> if the csv record is unterminated; <see cref="CsvRecordStatus.Complete"/> if the csv record was terminated.</returns>
    public static (CsvRecordStatus, string[]) Parse(StringBuilder line, char delimiter, CsvInnerQuoting quoting = CsvInnerQuoting.Duplicate)
    {
        if (line.Length == 0)
            return (CsvRecordStatus.Invalid, []);

        // A builder held in one chunk is read in place; otherwise it is copied once into a string.
        var sb = line.TryGetSingleChunk(out var chunk) ? chunk.Span : line.ToString().AsSpan();
        var fields = new List<string>(16);
        var fieldBuilder = new StringBuilder(256);
        var first = true;
        var quoted = false;
        var notNull = false;
        var isDoubling = quoting == CsvInnerQuoting.Duplicate;
        var isEscaping = quoting == CsvInnerQuoting.Escape;
        // Set after a closing quote, so characters up to the next delimiter are dropped: "ab"cd
        // gives ab.
        var ignoreQuote = false;

        for (var i = 0; i < sb.Length; i++)
        {
            var c = sb[i];
            switch (c)
            {
                case '"':
                    if (ignoreQuote) break;
                    // A quote opens a field only at its start or after whitespace, which is then
                    // discarded; a quote in the middle of an unquoted field is kept as text.
                    // notNull makes an empty quoted field an empty string rather than null.
                    if (first || (!quoted && fieldBuilder.IsWhitespaceOnly()))
                    {
                        fieldBuilder.Clear();
                        quoted = true;
                        notNull = true;
                    }
                    else if (quoted)
                    {
                        var next = i < sb.Length - 1 ? sb[i + 1] : (char?)null;
                        // With Duplicate quoting, two quotes inside a quoted field become one; any
                        // other quote closes the field.
                        if (isDoubling && next == '"')
                        {
                            fieldBuilder.Append('"');
                            i++;
                        }
                        else
                        {
                            quoted = false;
                            ignoreQuote = true;
                        }
                    }
                    else
                    {
                        fieldBuilder.Append(c);
                    }
                    first = false;
                    break;
                case '\\':
                    if (ignoreQuote) break;
                    first = false;
                    // With Escape quoting, a backslash before a quote yields the quote, and other
                    // backslashes are kept.
                    if (quoted && isEscaping)
                    {
                        var next = i < sb.Length - 1 ? sb[i + 1] : (char?)null;
                        if (next == '"')
                        {
                            fieldBuilder.Append('"');
                            i++;
                        }
                        else
                            fieldBuilder.Append(c);
                    }
                    else
                        fieldBuilder.Append(c);
                    break;
                default:
                    if (c == delimiter)
                    {
                        ignoreQuote = false;
                        first = false;
                        // A delimiter inside quotes is part of the field text.
                        if (quoted)
                        {
                            fieldBuilder.Append(c);
                        }
                        else
                        {
                            first = true;
                            quoted = false;
                            // An unquoted empty field becomes null and a quoted empty one an empty
                            // string: a,,"" gives a, null and an empty string.
                            fields.Add(notNull || fieldBuilder.Length > 0 ? fieldBuilder.ToString() : null);
                            fieldBuilder.Clear();
                            notNull = false;
                        }
                    }
                    else if (!ignoreQuote)
                    {
                        first = false;
                        fieldBuilder.Append(c);
                    }
                    break;
            }
        }
        fields.Add(notNull || fieldBuilder.Length > 0 ? fieldBuilder.ToString() : null);

        // Still being inside quotes at the end means the record continues on the next physical
        // line.
        return (quoted ? CsvRecordStatus.Incomplete : CsvRecordStatus.Complete, fields.ToArray());
    }

    private static bool TryGetSingleChunk(this StringBuilder builder, out ReadOnlyMemory<char> chunk)
    {
        var chunks = builder.GetChunks();
        chunk = chunks.MoveNext() ? chunks.Current : ReadOnlyMemory<char>.Empty;
        // True only when the first chunk holds the whole content.
        return chunk.Length == builder.Length;
    }

    private static bool IsWhitespaceOnly(this StringBuilder builder)
    {
        // An empty builder counts as whitespace only, so a quote at the very start of a field
        // opens it.
        foreach (var part in builder.GetChunks())
        {
            if (!part.Span.IsWhiteSpace())
                return false;
        }
        return true;
    }
}
