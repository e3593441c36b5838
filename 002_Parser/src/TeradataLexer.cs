/*
 * Teradata lexer that returns one short token id per GetNextTokenId call. The first character is
 * read and the next one peeked. ASCII letters start identifiers or keywords, and runs of blanks
 * become whitespace. Two-character operators and comment openers are matched on a packed character
 * pair. Remaining single characters go through a switch, with digits tested last. Helper readers
 * advance the shared TextBufferReader past literals, quoted identifiers and comments, and
 * GetTokenType groups the ids into coarse token types.
 */
using System.Collections.Frozen;
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Teradata;

internal sealed class TeradataLexer : BaseLexer
{
    internal TeradataLexer(string text, bool echoMode)
        : base(text, echoMode)
    {
        // Called only after the base constructor has taken the text and echo mode.
        InitializeTokens();
    }

    /// <summary>
    /// Comment, whitespace and line-terminator ids, handed to the base lexer through
    /// GetSemanticIgnoredTokenIds; built once, since the set never changes.
    /// </summary>
    private static readonly FrozenSet<short> theSemanticIgnoredTokenIdSet = FrozenSet.Create([
        (short)TokenId.SingleLineComment,
        (short)TokenId.MultiLineComment,
        (short)TokenId.Whitespace,
        (short)TokenId.LineTerminator,
    ]);

    /// <summary>
    /// Used by SkipDigits to find the first non-digit in one search call.
    /// </summary>
    private static readonly System.Buffers.SearchValues<char> theDigitChars =
        System.Buffers.SearchValues.Create("0123456789".AsSpan());

    /// <summary>
    /// Stop characters for ReadStringLiteral: a quote may close the literal, and a backslash
    /// escapes the next character.
    /// </summary>
    private static readonly System.Buffers.SearchValues<char> theSingleQuoteOrBackslashChars =
        System.Buffers.SearchValues.Create("'\\".AsSpan());

    private static readonly System.Buffers.SearchValues<char> theDoubleQuoteOrBackslashChars =
        System.Buffers.SearchValues.Create("\"\\".AsSpan());

    /// <summary>
    /// The first char goes in the low 16 bits and the second in the high 16, so one switch can
    /// match both. For '&lt;' (0x3C) and '=' (0x3D) the key is 0x003D003C.
    /// </summary>
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    private static uint PackTwoChars(char first, char second) => (uint)first | ((uint)second << 16);

    protected override FrozenSet<short> GetSemanticIgnoredTokenIds() => theSemanticIgnoredTokenIdSet;

    public override short SpecificWhitespaceTokenId => (short)TokenId.Whitespace;

    protected override short GetNextTokenId(TextBufferReader buffer)
    {
        // c is consumed but nextChar is only peeked, so every branch that keeps a two-character
        // token must Read it.
        var c = buffer.Read();
        var nextChar = buffer.Peek();
        TokenId tokenId;
        // ASCII letter test. OR-ing 0x20 folds upper case to lower case, and the unsigned cast
        // turns anything below 'a' into a large value. 'Q' (0x51) becomes 0x71, and minus 0x61
        // gives 16, within 25. '@' (0x40) becomes 0x60, and minus 0x61 wraps around and fails.
        if ((uint)((c | 0x20) - 'a') <= 'z' - 'a')
        {
            tokenId = ReadFollowingIdentifierOrKeywordTokenId(buffer);
            return (short)tokenId;
        }

        // The run stops before a newline, so "\r\n" gives a Whitespace token for '\r' and a
        // separate LineTerminator for '\n'.
        if (c == ' ' || c == '\t' || c == '\r' || c == '\v' || c == '\f')
        {
            while (buffer.Peek() != '\n' && char.IsWhiteSpace(buffer.Peek()))
            {
                buffer.Read();
            }

            tokenId = TokenId.Whitespace;
            goto PAST_CASE_HANDLING;
        }

        if (c == '_')
        {
            tokenId = ReadFollowingIdentifierOrKeywordTokenId(buffer);
            goto PAST_CASE_HANDLING;
        }

        // Non-ASCII letters also start identifiers, checked after the cheaper ASCII tests.
        if (c >= 128 && char.IsLetter(c))
        {
            tokenId = ReadFollowingIdentifierOrKeywordTokenId(buffer);
            goto PAST_CASE_HANDLING;
        }

        // Non-ASCII blanks form whitespace runs under the same newline rule as ASCII ones.
        if (c != '\n' && c >= 128 && char.IsWhiteSpace(c))
        {
            while (buffer.Peek() != '\n' && char.IsWhiteSpace(buffer.Peek()))
            {
                buffer.Read();
            }

            tokenId = TokenId.Whitespace;
            goto PAST_CASE_HANDLING;
        }

        // Pairs are tried before single characters, so "<=" is not split into '<' and '='. Each
        // operator case Reads the second character, while the two comment handlers consume their
        // own text.
        switch (PackTwoChars(c, nextChar))
        {
            case (uint)('|' | '|' << 16):
                buffer.Read();
                return (short)TokenId.Concatenation;
            case (uint)('<' | '>' << 16):
                buffer.Read();
                return (short)TokenId.Inequality;
            case (uint)('<' | '<' << 16):
                buffer.Read();
                return (short)TokenId.BitwiseShiftLeft;
            case (uint)('<' | '=' << 16):
                buffer.Read();
                return (short)TokenId.LessThanOrEqual;
            case (uint)('!' | '=' << 16):
                buffer.Read();
                return (short)TokenId.Inequality;
            // '!>' yields LessThanOrEqual and '!<' yields GreaterThanOrEqual.
            case (uint)('!' | '>' << 16):
                buffer.Read();
                return (short)TokenId.LessThanOrEqual;
            case (uint)('!' | '<' << 16):
                buffer.Read();
                return (short)TokenId.GreaterThanOrEqual;
            case (uint)('>' | '=' << 16):
                buffer.Read();
                return (short)TokenId.GreaterThanOrEqual;
            case (uint)('>' | '>' << 16):
                buffer.Read();
                return (short)TokenId.BitwiseShiftRight;
            case (uint)('-' | '-' << 16):
                return (short)HandleSingleLineComment(buffer);
            case (uint)('/' | '*' << 16):
                return (short)HandleMultiLineComment(buffer);
        }

        // Stays Invalid if neither a case below nor the digit test matches, so an unknown
        // character becomes a one-character Invalid token.
        tokenId = TokenId.Invalid;
        switch (c)
        {
            case '.':
                // A dot directly followed by a digit starts a numeric literal such as ".5", which
                // ReadNumericLiteral reports as RealLiteral.
                if (nextChar >= '0' && nextChar <= '9')
                {
                    tokenId = ReadNumericLiteral(buffer, c);
                    goto PAST_CASE_HANDLING;
                }

                tokenId = TokenId.Dot;
                goto PAST_CASE_HANDLING;
            case ',':
                tokenId = TokenId.Comma;
                goto PAST_CASE_HANDLING;
            case '(':
                tokenId = TokenId.OpenParen;
                goto PAST_CASE_HANDLING;
            case ')':
                tokenId = TokenId.CloseParen;
                goto PAST_CASE_HANDLING;
            case ':':
                tokenId = TokenId.Colon;
                goto PAST_CASE_HANDLING;
            case ';':
                tokenId = TokenId.Semicolon;
                goto PAST_CASE_HANDLING;
            case '=':
                tokenId = TokenId.Equality;
                goto PAST_CASE_HANDLING;
            case '+':
                tokenId = TokenId.Addition;
                goto PAST_CASE_HANDLING;
            case '*':
                tokenId = TokenId.Multiplication;
                goto PAST_CASE_HANDLING;
            case '^':
                tokenId = TokenId.Exponentiation;
                goto PAST_CASE_HANDLING;
            case '\n':
                tokenId = TokenId.LineTerminator;
                goto PAST_CASE_HANDLING;
            case '/':
                tokenId = TokenId.Division;
                goto PAST_CASE_HANDLING;
            // Reached only for a lone '-', because "--" was taken as a comment above; in the same
            // way, '/' here is never followed by '*'.
            case '-':
                tokenId = TokenId.Subtraction;
                goto PAST_CASE_HANDLING;
            case '\'':
                // Only single quotes start string literals; a double quote starts a quoted
                // identifier instead.
                tokenId = ReadStringLiteral(buffer, c);
                goto PAST_CASE_HANDLING;
            case '"':
                tokenId = ReadQuotedIdentifier(buffer, c, c);
                goto PAST_CASE_HANDLING;
            case '~':
                tokenId = TokenId.BitwiseNot;
                goto PAST_CASE_HANDLING;
            case '#':
                tokenId = TokenId.BitwiseXor;
                goto PAST_CASE_HANDLING;
            case '&':
                tokenId = TokenId.BitwiseAnd;
                goto PAST_CASE_HANDLING;
            case '|':
                tokenId = TokenId.BitwiseOr;
                goto PAST_CASE_HANDLING;
            case '%':
                tokenId = TokenId.Percentage;
                goto PAST_CASE_HANDLING;
            case '>':
                tokenId = TokenId.GreaterThan;
                goto PAST_CASE_HANDLING;
            case '<':
                tokenId = TokenId.LessThan;
                goto PAST_CASE_HANDLING;
            case '!':
                tokenId = TokenId.Exclamation;
                goto PAST_CASE_HANDLING;
            case '[':
                tokenId = TokenId.OpenBracket;
                goto PAST_CASE_HANDLING;
            case ']':
                tokenId = TokenId.CloseBracket;
                goto PAST_CASE_HANDLING;
        }

        // Digits are tested after the switch because no case covers them.
        if (c >= '0' && c <= '9')
        {
            tokenId = ReadNumericLiteral(buffer, c);
        }

        PAST_CASE_HANDLING:
        return (short)tokenId;
    }

    public override TokenType GetTokenType(short tokenId)
    {
        // These explicit cases are checked first, so they win over the numeric ranges below.
        var tdId = (TokenId)tokenId;
        switch (tdId)
        {
            case TokenId.LineTerminator:
            case TokenId.Whitespace:
                return TokenType.Whitespace;

            case TokenId.SingleLineComment:
            case TokenId.MultiLineComment:
                return TokenType.Comment;

            case TokenId.StringLiteral:
            case TokenId.IntegerLiteral:
            case TokenId.RealLiteral:
                return TokenType.Literal;

            case TokenId.QuotedIdentifier:
            case TokenId.Identifier:
                return TokenType.Identifier;

            case TokenId.OpenParen: return TokenType.OpenParen;
            case TokenId.CloseParen: return TokenType.CloseParen;
            case TokenId.Comma: return TokenType.Comma;
            case TokenId.Dot: return TokenType.Dot;
            case TokenId.Semicolon: return TokenType.Semicolon;
            case TokenId.Colon: return TokenType.Delimiter;
        }

        // Ids strictly between 18 and 40 are operators, and ids strictly between 41 and KeywordEnd
        // are reserved keywords. Ids 18, 40 and 41 fall through to Unclassified unless they are
        // listed above.
        if (tokenId > 18 && tokenId < 40)
            return TokenType.Operator;

        if (tokenId > 41 && tokenId < (short)TokenId.KeywordEnd)
            return TokenType.ReservedKeyword;

        return TokenType.Unclassified;
    }

    private static TokenId ReadFollowingIdentifierOrKeywordTokenId(TextBufferReader buffer)
    {
        const TokenId noMatchResult = TokenId.Identifier;

        // Steps back one position so the slice includes the first character, which GetNextTokenId
        // has already read.
        var offset = buffer.Offset - 1;
        char next;
        while (!buffer.IsAtEnd)
        {
            next = buffer.Peek();
            // Identifier characters are letters, digits, '#', '$', '@' and '_'; the first
            // character that is not one of these is left unread.
            if (!char.IsLetterOrDigit(next) && next != '#' && next != '$' && next != '@' && next != '_')
                break;
            buffer.Read();
        }

        var text = buffer.Slice(offset, buffer.Offset - offset);
        // A slice that is not in the keyword table yields Identifier.
        return TeradataKeywordTable.FrozenKeywordSpanLookup.TryGetValue(text, out var tokenId) ? tokenId : noMatchResult;
    }

    private static TokenId HandleMultiLineComment(TextBufferReader buffer)
    {
        buffer.Advance();

        var remainder = buffer.SliceFromOffset();
        var newLineOffset = remainder.IndexOf("*/".AsSpan(), StringComparison.Ordinal);
        // Include terminator (if any)
        buffer.Advance(newLineOffset < 0 ? remainder.Length : newLineOffset + 2);

        return TokenId.MultiLineComment;
    }

    private static TokenId ReadNumericLiteral(TextBufferReader buffer, char ch)
    {
        const TokenId fixedPointNoMatchResult = TokenId.IntegerLiteral;
        const TokenId realMatchResult = TokenId.RealLiteral;

        // The caller has already read the first digit or dot; this consumes the rest of the
        // integer part.
        SkipDigits(buffer, theDigitChars);

        var cc = buffer.Peek();
        var hasDecimal = cc == '.';

        // Only '.', 'e' or 'E' after the digits extend the literal; any other character ends it.
        switch (cc)
        {
            case '.':
            case 'e':
            case 'E':
                if (hasDecimal)
                {
                    buffer.Read();
                    SkipDigits(buffer, theDigitChars);
                    cc = buffer.Peek();
                }

                // Apply exponent
                if (cc == 'e' || cc == 'E')
                {
                    buffer.Read();
                    if (buffer.Peek() is '+' or '-') buffer.Read();
                    SkipDigits(buffer, theDigitChars);
                }

                // "12.5e-3" reads ".5" and then "e-3", and gives RealLiteral. "12e3" consumes the
                // exponent but, having no point, gives IntegerLiteral.
                return hasDecimal || ch == '.' ? realMatchResult : fixedPointNoMatchResult;
        }

        // "42" ends here as IntegerLiteral; ".5" also ends here, as RealLiteral, because ch is
        // '.'.
        return ch == '.' ? realMatchResult : fixedPointNoMatchResult;
    }

    private static TokenId HandleSingleLineComment(TextBufferReader buffer)
    {
        ParseSingleLineCommentToLf(buffer);

        return TokenId.SingleLineComment;
    }

    private static TokenId ReadStringLiteral(TextBufferReader buffer, char quote)
    {
        const TokenId noMatchResult = TokenId.StringLiteral;
        const TokenId matchResult = TokenId.StringLiteral;

        var quoteChars = quote == '"' ? theDoubleQuoteOrBackslashChars : theSingleQuoteOrBackslashChars;

        // Each pass jumps straight to the next quote or backslash instead of reading one character
        // at a time.
        while (buffer.Offset < buffer.Length)
        {
            var span = buffer.SliceFromOffset();
            var nextIx = span.IndexOfAny(quoteChars);
            // A literal with no closing quote before the end of input still gives StringLiteral,
            // with the reader at the end.
            if (nextIx < 0)
            {
                buffer.Advance(span.Length);
                return noMatchResult;
            }

            buffer.Advance(nextIx);
            // A backslash consumes the following character whatever it is, so a quote after it
            // does not end the literal.
            if (buffer.Read() == '\\')
            {
                if (!buffer.IsAtEnd)
                {
                    buffer.Read();
                }
            }
            else if (buffer.Peek() == quote)
            {
                // A doubled quote, as in 'it''s', is one escaped quote, and the scan goes on.
                buffer.Read();
            }
            else
            {
                // After a closing single quote, an optional character-set suffix becomes part of
                // the same token.
                if (quote == '\'')
                    ReadCharacterSetSpecification(buffer);

                return matchResult;
            }
        }

        // EOF
        return matchResult;
    }

    private static void ReadCharacterSetSpecification(TextBufferReader buffer)
    {
        var cc = buffer.Peek();
        // The suffix is X, then optionally one of B, C, G or N, then optionally one of F, U or V,
        // all case-insensitive. For 'AB'XC the token ends after the C.
        var matched = cc == 'X' || cc == 'x';
        if (!matched)
            return;

        buffer.Read();

        cc = buffer.Peek();
        matched = cc is 'B' or 'C' or 'G' or 'N' or 'b' or 'c' or 'g' or 'n';
        if (matched)
        {
            buffer.Read();
            cc = buffer.Peek();
            matched = cc is 'F' or 'U' or 'V' or 'f' or 'u' or 'v';
            if (matched)
                buffer.Read();
        }
    }

    private static (bool Match, string Text) ReadMultiLineComment(TextBufferReader buffer, string terminator)
    {
        var span = buffer.SliceFromOffset();
        var ix = span.IndexOf(terminator.AsSpan(), StringComparison.Ordinal);
        if (ix < 0)
        {
            // Hit EOF
            var text = span.ToString();
            buffer.Advance(span.Length);
            return (false, text);
        }

        var beforeEndTerminator = ix == 0 ? string.Empty : span[..ix].ToString();
        buffer.Advance(ix + terminator.Length);

        return (true, $"{beforeEndTerminator}{terminator}");
    }

    private static TokenId ReadQuotedIdentifier(TextBufferReader buffer, char quote, char endQuote)
    {
        var span = buffer.SliceFromOffset();
        // The identifier ends at the first endQuote after the opening one, and that quote is
        // included in the token; without one the identifier runs to the end of input.
        var newOffset = span.IndexOf(endQuote);
        if (newOffset < 0)
        {
            // Hit EOF
            buffer.Advance(span.Length);
        }
        else
        {
            // Include end quote
            buffer.Advance(newOffset + 1);
        }

        return TokenId.QuotedIdentifier;
    }


    // Skip over optional digits
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    private static void SkipDigits(TextBufferReader buffer, System.Buffers.SearchValues<char> digitChars)
    {
        var span = buffer.SliceFromOffset();

        // IndexOfAnyExcept returns -1 when every remaining character is a digit, and then the
        // whole remainder is skipped.
        var nonDigitIndex = span.IndexOfAnyExcept(digitChars);
        buffer.Advance(nonDigitIndex < 0 ? span.Length : nonDigitIndex);
    }

}
