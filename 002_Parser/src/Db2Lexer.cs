/*
 * Splits query text into tokens. GetNextTokenId reads one character from the shared
 * TextBufferReader and picks a token kind from it and the peeked next character. Tokens longer
 * than one character go to a Read helper that advances that same reader. Each helper assumes the
 * opening character is already consumed and stops on the first character of the next token.
 * GetTokenType later sorts the returned ids into broad types by numeric band.
 */
using System;
using System.Buffers;
using System.Collections.Frozen;
using System.Runtime.CompilerServices;
using System.Text;
using Parser.Base;
using Parser.Db2;

internal sealed class Db2Lexer : BaseLexer
{
    internal Db2Lexer(string source, bool initializeTokens)
        : base(source, initializeTokens)
    {
        this.InitializeTokens();
    }

    /// <summary>
    /// Ids given to the base class through GetSemanticIgnoredTokenIds; apart from whitespace they
    /// are listed as plain numbers. The set is built once and only read afterwards.
    /// </summary>
    private static readonly FrozenSet<short> _semanticIgnoredTokenIds =
        FrozenSet.Create<short>(
        [
            ((short)TokenId.Whitespace),
            9,
            15,
            10,
            14,
        ]);

    /// <summary>
    /// Characters that BufferNumber treats as one numeric run; its search stops at the first
    /// character outside this set.
    /// </summary>
    private static readonly SearchValues<char> _digits = SearchValues.Create("0123456789".AsSpan());
    /// <summary>
    /// Stop characters for ReadStringLiteral: the closing quote and the backslash escape, kept as
    /// one set per opening quote so each scan is a single search.
    /// </summary>
    private static readonly SearchValues<char> _singleLineQuotes = SearchValues.Create(@"'\".AsSpan());
    private static readonly SearchValues<char> _doubleLineQuotes = SearchValues.Create(@"""\".AsSpan());

    /// <summary>
    /// Packs the first character into the low 16 bits and the second into the high 16 bits, so a
    /// pair matches one switch label: '&gt;' (0x3E) then '=' (0x3D) gives 0x003D003E.
    /// </summary>
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    private static uint MakeKey(char first, char second) => first | ((uint)second << 16);

    protected override FrozenSet<short> GetSemanticIgnoredTokenIds() => _semanticIgnoredTokenIds;

    public override short SpecificWhitespaceTokenId
    {
        get { return ((short)TokenId.Whitespace); }
    }

    /// <summary>
    /// Consumes exactly one token and returns its id; the reader enters on the token's first
    /// character and leaves on the next token's first character.
    /// </summary>
    protected override short GetNextTokenId(TextBufferReader reader)
    {
        // Detect the next token based upon its initial character
        char c = reader.Read();
        TokenId result;
        char next = reader.Peek();

        string tokenClassHandlingResult = null;
        // ASCII letter test in one comparison: OR-ing 0x20 lower-cases a capital, and unsigned
        // subtraction turns anything below 'a' into a huge value. 'Q' (0x51) becomes 'q', 16 past
        // 'a', and passes; '@' (0x40) becomes '`', one below 'a', wraps and fails.
        if ((uint)((c | 0x20) - 'a') <= ('z' - 'a'))
        {
            // X' or x' opens a hex literal instead of an identifier starting with x.
            if (next == '\'' && (c | 0x20) == 'x')
            {
                result = HandleHexIntegerLiteral(reader, c);
            }
            else
            {
                result = ReadIdentifier(reader, c, out tokenClassHandlingResult);
            }
        }
        else if (c == ' ' || c == '\t' || c == '\r' || c == (char)11 || c == (char)12)
        {
            // Keep consuming while the next character is white space
            while (reader.Peek() != '\n' && char.IsWhiteSpace(reader.Peek()))
            {
                reader.Read();
            }

            // The loop stops before '\n', so a line break never joins a whitespace run and always
            // yields its own LineTerminator token.
            result = TokenId.Whitespace;
        }
        else if (c == '_')
        {
            result = ReadIdentifier(reader, c, out tokenClassHandlingResult);
        }
        else if (c >= 128 && char.IsLetter(c))
        {
            result = ReadIdentifier(reader, c, out tokenClassHandlingResult);
        }
        else if (c != '\n' && c >= 128 && char.IsWhiteSpace(c))
        {
            // Keep consuming while the next character is white space
            while (reader.Peek() != '\n' && char.IsWhiteSpace(reader.Peek()))
            {
                reader.Read();
            }

            result = TokenId.Whitespace;
        }
        else
        {
            // Combined token cases: detect 2-char operators with a single switch
            switch (MakeKey(c, next))
            {
                // Labels are built as in MakeKey; on a match the branch reads the second character
                // so both form one token, as with '<>'.
                case '|' | ('|' << 16):
                    reader.Read();
                    return 21;
                case '>' | ('=' << 16):
                    reader.Read();
                    return (short)TokenId.GreaterThanOrEqual;
                case '<' | ('=' << 16):
                    reader.Read();
                    return (short)TokenId.LessThanOrEqual;
                case '<' | ('>' << 16):
                    reader.Read();
                    return (short)TokenId.Inequality;
                case '!' | ('=' << 16):
                    reader.Read();
                    return (short)TokenId.Inequality;
                case '/' | ('*' << 16):
                    // The comment readers consume their own text; the reader still sits on '*' or
                    // on the second '-'.
                    return (short)ReadMultiLineComment(reader);
                case '-' | ('-' << 16):
                    return (short)ReadSingleLineComment(reader);
            }

            // Most single characters need no further reading. A '.' before a digit starts a number
            // such as .5, quotes start strings or quoted identifiers, and digits start numbers.
            // Anything else is Invalid after consuming one character.
            result = c switch
            {
                '.' => (next >= '0' && next <= '9') ? ReadNumber(reader, c) : TokenId.Dot,
                ',' => TokenId.Comma,
                '(' => TokenId.OpenParen,
                ')' => TokenId.CloseParen,
                '[' => TokenId.OpenBrace,
                ']' => TokenId.CloseBrace,
                ':' => TokenId.Colon,
                ';' => TokenId.Semicolon,
                '=' => TokenId.Equality,
                '+' => TokenId.Addition,
                '*' => TokenId.Multiplication,
                '\n' => TokenId.LineTerminator,
                '/' => TokenId.Division,
                '-' => TokenId.Subtraction,
                '\'' => ReadStringLiteral(reader, c),
                '"' => ReadQuotedIdentifier(reader, c, c),
                '|' => TokenId.Or,
                '>' => TokenId.GreaterThan,
                '<' => TokenId.LessThan,
                _ => (c >= '0' && c <= '9') ? ReadNumber(reader, c) : TokenId.Invalid
            };
        }

        // Return the identified token
        return ((short)result);
    }

    public override TokenType GetTokenType(short tokenId)
    {
        return MapTokenType((TokenId)tokenId);
    }

    private static TokenType MapTokenType(TokenId tokenId)
    {
        // Ids 20 to 34 are operators, settled before the named cases are tried.
        if ((short)tokenId > 19 && (short)tokenId < 35)
        {
            return TokenType.Operator;
        }

        switch (tokenId)
        {
            case TokenId.Whitespace:
                return TokenType.Whitespace;
            case TokenId.Identifier:
                return TokenType.Identifier;
            case TokenId.OpenParen:
                return TokenType.OpenParen;
            case TokenId.CloseParen:
                return TokenType.CloseParen;
            case TokenId.MultiLineComment:
            case TokenId.SingleLineComment:
                return TokenType.Comment;
            case TokenId.Dot:
                return TokenType.Dot;
            case TokenId.Semicolon:
                return TokenType.Semicolon;
            default:
                short id = (short)tokenId;
                // Ids 37 to 735 are keywords except 560 to 734, which are data types: 600 gives
                // DataType and 735 gives Keyword. Other unnamed ids are Unknown.
                if (id > 36 && id < 736)
                {
                    return (id >= 560 && id < 735) ? TokenType.DataType : TokenType.Keyword;
                }

                return TokenType.Unknown;
        }
    }

    /// <summary>
    /// Extends a word whose first character c is already consumed and returns either the keyword id
    /// or Identifier, with the spelling as written passed out through word.
    /// </summary>
    protected static TokenId ReadIdentifier(TextBufferReader reader, char c, out string word)
    {
        var builder = new StringBuilder(c.ToString());
        if (IsIdentifierStart(c))
        {
            while (!reader.IsAtEnd)
            {
                char next = reader.Read();
                // Letters, digits, '#', '$', '@' and '_' continue a word; any other character ends
                // it.
                if (!char.IsLetterOrDigit(next) && next != '#' && next != '$' && next != '@' && next != '_')
                {
                    // Put back the character that ends the identifier
                    reader.ReadReverse();
                    break;
                }

                builder.Append(next);
            }
        }

        word = builder.ToString();
        // Lower-casing gives SELECT, Select and select the same lookup key, while word keeps the
        // original spelling.
        return TokenKeywords.FrozenKeywordMap.TryGetValue(word.ToLowerInvariant(), out TokenId keyword)
            ? keyword
            : TokenId.Identifier;
    }

    private static bool IsIdentifierStart(char c) => char.IsLetter(c) || c == '_';

    protected static TokenId ReadMultiLineComment(TextBufferReader reader)
    {
        int commentDepth = 0;
        char previousChar = '/';
        while (reader.Offset < reader.Length)
        {
            string seq = $"{previousChar}{reader.Peek()}";
            if (seq == "/*")
            {
                commentDepth++;
            }
            else if (seq == "*/")
            {
                reader.Read();

                if (--commentDepth == 0)
                {
                    break;
                }
            }

            previousChar = reader.Read();
        }

        return TokenId.MultiLineComment;
    }

    /// <summary>
    /// Reads integer digits, then an optional '.' with fraction digits, then an optional E or e
    /// with an optional sign and exponent digits. Only a '.' makes it real: 1.5e-3 is real and
    /// 12e5 an integer. A leading-dot call such as .5 or .5e2 returns real.
    /// </summary>
    protected static TokenId ReadNumber(TextBufferReader reader, char c)
    {
        BufferNumber(reader);
        var next = reader.Peek();
        bool isRealLiteral = (next == '.');
        switch (next)
        {
            case ('.') or ('E') or ('e'):
                if (isRealLiteral)
                {
                    reader.Read();
                    BufferNumber(reader);
                    next = reader.Peek();
                }

                if (next == 'E' || next == 'e')
                {
                    reader.Read();
                    if (reader.Peek() is '+' or '-')
                        reader.Read();
                    BufferNumber(reader);
                }

                return (isRealLiteral || c == '.') ? TokenId.RealLiteral : TokenId.IntegerLiteral;
            default:
                if (c == '.')
                    return TokenId.RealLiteral;

                return TokenId.IntegerLiteral;
        }
    }

    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    private static void BufferNumber(TextBufferReader reader)
    {
        var dataSpan = reader.SliceFromOffset();
        var idx = dataSpan.IndexOfAnyExcept(_digits);
        // IndexOfAnyExcept returns -1 when every remaining character is in the set, and the whole
        // rest is then consumed.
        reader.Advance(idx < 0 ? dataSpan.Length : idx);
    }

    /// <summary>
    /// Enters with X consumed and the quote next, then counts hex digits up to the closing quote
    /// and needs an even count. X'0A1F' is HexIntegerLiteral, X'0A1' is Invalid, and X'' passes
    /// with zero digits. A non-hex character or the end of text also gives Invalid.
    /// </summary>
    private static TokenId HandleHexIntegerLiteral(TextBufferReader reader, char x)
    {
        int index = 0;
        var firstChar = reader.Read();
        if (firstChar != '\'')
        {
            return TokenId.Invalid;
        }

        while (reader.Offset < reader.Length)
        {
            char c = Char.ToUpper(reader.Peek());

            switch (c)
            {
                case '\'':
                    reader.Read();
                    return (index % 2 == 0 ? TokenId.HexIntegerLiteral : TokenId.Invalid);
                case (>= ('0') and <= ('9')) or (>= ('A') and <= ('F')):
                    reader.Read();
                    index++;
                    break;
                default:
                    return (TokenId.Invalid);
            }

        }
        return TokenId.Invalid;
    }

    /// <summary>
    /// Consumes the second '-' and the rest of the line but not '\n', which becomes the next
    /// LineTerminator token.
    /// </summary>
    protected static TokenId ReadSingleLineComment(TextBufferReader reader)
    {
        reader.Read();

        while (!reader.IsAtEnd && reader.Peek() != '\n')
        {
            reader.Read();
        }

        return TokenId.SingleLineComment;
    }

    /// <summary>
    /// Enters after the opening quote and jumps to each next quote or backslash. A backslash skips
    /// one character, and a doubled quote stays inside, so 'it''s' is one token; a lone quote ends
    /// it. Unclosed text runs to the end and is still a StringLiteral.
    /// </summary>
    protected static TokenId ReadStringLiteral(TextBufferReader reader, char start)
    {
        SearchValues<char> quoteSet = start == '"' ? _doubleLineQuotes : _singleLineQuotes;
        while (reader.Offset < reader.Length)
        {
            var span = reader.SliceFromOffset();
            var toAdvance = span.IndexOfAny(quoteSet);

            if (toAdvance < 0)
            {
                reader.Advance(span.Length);
                return TokenId.StringLiteral;
            }

            reader.Advance(toAdvance);
            switch (reader.Read())
            {
                case ('\\'):
                    if (!reader.IsAtEnd)
                    {
                        // Consume next character to allow for escape sequences.
                        reader.Read();
                    }

                    break;
                default:
                    switch (reader.Peek())
                    {
                        case (var c) when c == start:
                            reader.Read();

                            break;
                        default:
                            return TokenId.StringLiteral;
                    }

                    break;
            }
        }

        return TokenId.StringLiteral;
    }

    private static (bool Found, string Content) ReadContentWithDelimited(TextBufferReader reader, string delimiter)
    {
        var remaining = reader.SliceFromOffset();
        var idx = remaining.IndexOf(delimiter.AsSpan(), StringComparison.Ordinal);
        if (idx < 0)
        {
            var result = remaining.ToString();
            reader.Advance(remaining.Length);
            return (false, result);
        }
        else
        {
            var prefix = idx == 0 ? string.Empty : remaining.Slice(0, idx).ToString();
            reader.Advance(idx + delimiter.Length);
            return (true, prefix + delimiter);
        }
    }

    /// <summary>
    /// Moves just past the next c1, or to the end if there is none, so the span from the opening
    /// quote through the closing one is one token.
    /// </summary>
    protected static TokenId ReadQuotedIdentifier(TextBufferReader reader, char c, char c1)
    {
        var remaining = reader.SliceFromOffset();
        var idx = remaining.IndexOf(c1);
        if (idx < 0)
            reader.Advance(remaining.Length);
        else
            reader.Advance(idx + 1);
        return TokenId.QuotedIdentifier;
    }
}
