/*
 * The scanner that SqliteParser stands on, which no file held. GetAllTokens splits
 * the text of a SqliteTextReader into tokens with SqliteTokenId kinds and their offsets (end
 * exclusive, as SqliteParser slices them), leaving out whitespace and comments, and ends the array
 * with a DocumentEndx token, which the parser's IsAtEnd takes for the end. A word is a keyword when
 * it names one of SqliteTokenId's keyword constants. GetText cuts the source between two offsets.
 */
namespace MetaAdapter.Dbs.Sqlite
{
    public class SqliteLexer(SqliteTextReader reader)
    {
        /// <summary>
        /// Every literal field whose value lies strictly between DocumentEndx and KeywordEnd
        /// becomes a keyword under its field name, matched without regard to case, so a field name
        /// has to be spelled the way the keyword is written.
        /// </summary>
        private static readonly Dictionary<string, short> Keywords = typeof(SqliteTokenId).GetFields()
            .Where(f => f.IsLiteral && (short)f.GetValue(null)! is > SqliteTokenId.DocumentEndx and < SqliteTokenId.KeywordEnd)
            .ToDictionary(f => f.Name, f => (short)f.GetValue(null)!, StringComparer.OrdinalIgnoreCase);

        public string GetText(long start, long end) => reader.Slice(start, end);

        public SqliteToken[] GetAllTokens()
        {
            var tokens = new List<SqliteToken>();
            while (!reader.IsAtEnd)
            {
                // The start offset is taken before the first character is read, so the token's
                // slice includes that character.
                var start = reader.Offset;
                var id = Next(reader.Read());
                // Trivia is dropped here, so the parser never sees whitespace, line ends or
                // comments.
                if (id is SqliteTokenId.Whitespace or SqliteTokenId.LineTerminator or SqliteTokenId.SingleLineComment or SqliteTokenId.MultiLineComment)
                    continue;
                // Only bare words are looked up; a quoted "select" stays a QuotedIdentifier.
                if (id == SqliteTokenId.Identifier && Keywords.TryGetValue(reader.Slice(start, reader.Offset), out var keyword))
                    id = keyword;
                tokens.Add(new SqliteToken(id) { StartOffset = start, EndOffset = reader.Offset });
            }

            // The end token has zero width at Length; empty input yields an array holding only
            // this token.
            tokens.Add(new SqliteToken(SqliteTokenId.DocumentEndx) { StartOffset = reader.Length, EndOffset = reader.Length });
            return tokens.ToArray();
        }

        /// <summary>Reads the rest of the token that starts with <paramref name="c"/> and gives its kind.</summary>
        private short Next(char c)
        {
            switch (c)
            {
                // CR and LF are separate tokens, so CRLF gives two LineTerminator tokens, and both
                // are dropped.
                case '\r' or '\n':
                    return SqliteTokenId.LineTerminator;
                case var _ when char.IsWhiteSpace(c):
                    return SqliteTokenId.Whitespace;
                // The comment stops before the line end, which then becomes its own LineTerminator
                // token.
                case '-' when reader.Peek() == '-':
                    while (!reader.IsAtEnd && reader.Peek() is not ('\r' or '\n')) reader.Read();
                    return SqliteTokenId.SingleLineComment;
                case '/' when reader.Peek() == '*':
                    reader.Read();
                    while (!reader.IsAtEnd && !(reader.Read() == '*' && reader.Peek() == '/')) { }
                    if (!reader.IsAtEnd) reader.Read();
                    return SqliteTokenId.MultiLineComment;
                case '\'' or '"':
                    // A doubled quote stands for one quote inside the literal.
                    while (!reader.IsAtEnd && (reader.Read() != c || reader.Peek() == c))
                        if (reader.PeekReverse() == c) reader.Read();
                    // The loop stops after a quote that is not doubled, or at the end of the input
                    // for an unclosed literal.
                    return c == '\'' ? SqliteTokenId.StringLiteral : SqliteTokenId.QuotedIdentifier;
                case var _ when char.IsDigit(c) || (c == '.' && char.IsDigit(reader.Peek())):
                    var real = c == '.';
                    // At most one point is taken, so "1.2.3" scans as 1.2 and then .3, which
                    // starts with a point followed by a digit; "1." is a RealLiteral.
                    while (char.IsDigit(reader.Peek()) || (!real && reader.Peek() == '.'))
                        real |= reader.Read() == '.';
                    return real ? SqliteTokenId.RealLiteral : SqliteTokenId.IntegerLiteral;
                // A word starts with a letter, '_' or '$' and goes on through letters, digits, '_'
                // and '$'.
                case var _ when char.IsLetter(c) || c is '_' or '$':
                    while (char.IsLetterOrDigit(reader.Peek()) || reader.Peek() is '_' or '$') reader.Read();
                    return SqliteTokenId.Identifier;
                case '<' or '>' or '=' or '!':
                    // The second character is consumed only for the two-character operators in the
                    // switch below; "<5" gives LessThan and leaves 5, and '!' without '=' gives
                    // Invalid.
                    var second = reader.Peek();
                    if (second == '=' || (c == '<' && second is '<' or '>') || (c == '>' && second == '>'))
                        reader.Read();
                    return (c, second) switch
                    {
                        ('<', '<') => SqliteTokenId.BitwiseShiftLeft,
                        ('>', '>') => SqliteTokenId.BitwiseShiftRight,
                        ('<', '=') => SqliteTokenId.LessThanOrEqual,
                        ('>', '=') => SqliteTokenId.GreaterThanOrEqual,
                        ('<', '>') or ('!', '=') => SqliteTokenId.Inequality,
                        ('=', '=') => SqliteTokenId.Equality,
                        ('<', _) => SqliteTokenId.LessThan,
                        ('>', _) => SqliteTokenId.GreaterThan,
                        ('=', _) => SqliteTokenId.Assignment,
                        _ => SqliteTokenId.Invalid
                    };
                default:
                    // Here '-' and '/' are the cases not taken by the comment branches, '.' is one
                    // not followed by a digit, and "||" gives two BitwiseOr tokens.
                    return c switch
                    {
                        '|' => SqliteTokenId.BitwiseOr, '*' => SqliteTokenId.Multiplication, '/' => SqliteTokenId.Division,
                        '%' => SqliteTokenId.Percentage, '+' => SqliteTokenId.Addition, '-' => SqliteTokenId.Subtraction,
                        '&' => SqliteTokenId.BitwiseAnd, '.' => SqliteTokenId.Dot, ',' => SqliteTokenId.Comma,
                        '(' => SqliteTokenId.OpenParen, ')' => SqliteTokenId.CloseParen, '`' => SqliteTokenId.Backtick,
                        '[' => SqliteTokenId.OpenSquareBracket, ']' => SqliteTokenId.CloseSquareBracket, ';' => SqliteTokenId.SemiColon,
                        _ => SqliteTokenId.Invalid
                    };
            }
        }
    }
}
