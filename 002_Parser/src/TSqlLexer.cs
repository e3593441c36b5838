/*
 * Turns SQL Server text into token ids, one per call to GetNextTokenId. Each call reads the first
 * character, peeks the next, and dispatches: ASCII letters and identifier prefixes go to
 * ParseLetter, whitespace is taken as a run, and two-character operators and comment openers are
 * matched on a packed pair. Anything left falls to a single-character switch, which hands literals
 * to the Parse helpers. The _atLineStart flag carries across calls so that a batch separator or
 * label is recognised only as the first word on a line. GetTokenType later maps each id to a broad
 * category.
 */
using Parser.Base;
using Parser.TSQL.Base;
using System;
using System.Buffers;
using System.Collections.Frozen;
using System.Linq;
using System.Runtime.CompilerServices;

internal class TSqlLexer : BaseLexer
{
	/// <summary>
	/// The keyword lookup that ParseLetter consults: TSqlKeywordTable's, the keywords spelled from
	/// the TokenId names (KeywordMap's keys are hidden strings and match no source word).
	/// </summary>
	private protected virtual FrozenDictionary<string, TokenId>.AlternateLookup<ReadOnlySpan<char>> KeywordLookup => TSqlKeywordTable.KeywordSpanLookup;

	/// <summary>
	/// When true, a double quote opens a string literal parsed like '...'. When false, it opens a
	/// quoted identifier, scanned with the same doubled-delimiter escape rule as [...]. Only
	/// ParseLetter changes it.
	/// </summary>
	private bool _doubleQuotedStrings;
	/// <summary>
	/// Starts true so the first word of the text counts as being at line start. A '\n' sets it
	/// true, and after each token it stays true only while that token is whitespace or a line
	/// terminator. So "  GO" qualifies, but the GO in "SELECT GO" does not.
	/// </summary>
	private bool _atLineStart = true;

	internal TSqlLexer(string text, bool htmlEncode) : base(text, htmlEncode) => InitializeTokens();

	/// <summary>
	/// Whitespace, both comment kinds and line terminators, handed to the base lexer through
	/// GetSemanticIgnoredTokenIds.
	/// </summary>
	private static readonly FrozenSet<short> SemanticIgnoredTokenIds = FrozenSet.Create(
		( short )TokenId.Whitespace,
		( short )TokenId.MultiLineComment,
		( short )TokenId.SingleLineComment,
		( short )TokenId.LineTerminator);

	// Fast-path character classification sets.
	private static readonly SearchValues<char> IdentifierTerminators = SearchValues.Create(
		Enumerable.Range(0, 256)
		.Select(static i => ( char )i)
		.Where(static c => !( char.IsLetterOrDigit(c) || c is '#' or '$' or '@' or '_' )).ToArray());
	/// <summary>
	/// Holds only the digits, so a run skipped with this set stops at a dot.
	/// </summary>
	private static readonly SearchValues<char> DecimalDigits = SearchValues.Create("0123456789".AsSpan());
	/// <summary>
	/// Used after a 0x prefix; both letter cases are accepted.
	/// </summary>
	private static readonly SearchValues<char> HexDigits = SearchValues.Create("0123456789ABCDEFabcdef".AsSpan());

	/// <summary>Packs two chars into a uint32 for switch-table dispatch.</summary>
	[MethodImpl(MethodImplOptions.AggressiveInlining)]
	private static uint PackChars( char a, char b ) => a | ( ( uint )b << 16 );

	public override short SpecificWhitespaceTokenId => ( short )TokenId.Whitespace;

	protected override FrozenSet<short> GetSemanticIgnoredTokenIds() => SemanticIgnoredTokenIds;

	protected override short GetNextTokenId( TextBufferReader buffer )
	{
		// Consumes the first character. next is only peeked, so any branch that uses it must read
		// it itself, as the N-prefix and two-character operator cases do.
		char c = buffer.Read();
		char next = buffer.Peek();

		// ASCII letters & some other common identifier characters.
		// Fast path for identifiers/keywords — covers the vast majority of tokens.
		TokenId nextToken;
		// ORing with 32 folds ASCII upper case to lower case, and the unsigned subtraction turns
		// anything below 'a' into a huge value, so one compare tests for A-Z and a-z. For example,
		// 'Q' (81) becomes 'q' (113), giving 16, which passes. '@' (64) becomes 96, and 96 - 97
		// wraps to 4294967295, which fails.
		if ( ( uint ) ( ( c | 32 ) - 'a' ) <= ( 'z' - 'a' ) )
		{
			// "n" prefix: check for National string literal (N'...' or N"...").
			if ( ( c | 32 ) == 'n' && ( next == '\'' || next == '"' ) )
			{
				buffer.Read();
				nextToken = ParseQuotedString( buffer, next );
			}
			else
			{
				nextToken = ParseLetter( buffer, c );
			}
		}
		// True general-case hot branches.
		else if ( c is ' ' or '\t' or '\r' or '\v' or '\f' )
		{
			// '\n' is left out of whitespace runs so it always yields its own LineTerminator
			// token, which is what resets _atLineStart.
			ParseWhitespaceExcludingLf( buffer );
			nextToken = TokenId.Whitespace;
		}
		else if ( c is '_' or '@' or '#' )
		{
			nextToken = ParseLetter( buffer, c );
		}
		else if ( c >= 128 && char.IsLetter( c ) )
		{
			nextToken = ParseLetter( buffer, c );
		}
		else if ( c != '\n' && c >= 128 && char.IsWhiteSpace( c ) )
		{
			// Non-ASCII whitespace, such as a no-break space, is taken as a run just like the
			// ASCII case above.
			ParseWhitespaceExcludingLf( buffer );
			nextToken = TokenId.Whitespace;
		}
		// Multi-char operators & line terminator — dispatch on packed (c, next).
		else
		{
			nextToken = TokenId.Invalid;
			// PackChars puts c in the low 16 bits and next in the high 16, so each case constant
			// stands for one ordered character pair. For example, '*' (42) and '=' (61) pack to 42
			// + 61 * 65536 = 3997738, the *= case. A pair that matches no case leaves nextToken
			// Invalid for the single-character switch below.
			switch ( PackChars( c, next ) )
			{
				case 2752573u: buffer.Read(); nextToken = TokenId.AssignmentMultiplication; break; // =*
				case 3997738u: buffer.Read(); nextToken = TokenId.MultiplicationAssignment; break; // *=
				case 3997743u: buffer.Read(); nextToken = TokenId.DivisionAssignment; break; // /=
				case 3997741u: buffer.Read(); nextToken = TokenId.SubtractionAssignment; break; // -=
				case 3997734u: buffer.Read(); nextToken = TokenId.AndAssignment; break; // &=
				case 3997820u: buffer.Read(); nextToken = TokenId.OrAssignment; break; // |=
				case 3997790u: buffer.Read(); nextToken = TokenId.XorAssignment; break; // ^=
				case 3997733u: buffer.Read(); nextToken = TokenId.ModuloAssignment; break; // %=
				case 3997758u: buffer.Read(); nextToken = TokenId.GreaterThanOrEqual; break; // >=
				case 3997756u: buffer.Read(); nextToken = TokenId.LessThanOrEqual; break; // <=
				case 4063292u: buffer.Read(); nextToken = TokenId.Inequality; break; // <>
				case 3997729u: buffer.Read(); nextToken = TokenId.Inequality; break; // !=
				case 4063265u: buffer.Read(); nextToken = TokenId.NotGreaterThan; break; // !>
				case 3932193u: buffer.Read(); nextToken = TokenId.NotLessThan; break; // !<
				// Any further '+' characters that follow, with or without whitespace between, are
				// absorbed, so "+= + +" is one AdditionAssignment token.
				case 3997739u:
					buffer.Read();
					nextToken = TokenId.AdditionAssignment;
					while ( NextNonWhitespaceChar( buffer ) == '+' )
						SkipDuplicateChar( buffer, '+' );
					break; // +=
				// The comment openers do not read next here; the comment parsers consume the rest
				// of the comment.
				case 2752559u: nextToken = ParseMultiLineComment( buffer ); break; // /*
				case 2949165u: nextToken = ParseSingleLineComment( buffer ); break; // --
				default: break;
			}

			// Single-char operator switch.
			if ( nextToken == TokenId.Invalid )
			{
				switch ( c )
				{
					case '.':
						// A dot followed by a digit, as in .5, starts a real literal whose digits
						// are consumed. Otherwise it is a plain Dot, so schema.table yields
						// separate tokens.
						char dot = next;
						if ( dot is >= '0' and <= '9' )
						{
							ParseDecimalFraction( buffer );
							nextToken = TokenId.RealLiteral;
							break;
						}
						nextToken = TokenId.Dot;
						break;

					// A '$' followed by a letter is read as a word through ParseLetter. Any other
					// '$', as in $12.50, is a money literal.
					case '$':
						if ( c == '$' )
						{
							char nn = char.ToUpperInvariant(next);
							if ( nn is >= 'A' and <= 'Z' )
							{
								int start = buffer.Offset - 1;
								ParseLetter( buffer, c );
								var slice = buffer.Slice( start, buffer.Offset - start );
								nextToken = slice.Equals( "$PARTITION".AsSpan(), StringComparison.OrdinalIgnoreCase )
									? TokenId.DollarPartition
									: TokenId.DollarIdentifier;
								break;
							}
						}
						nextToken = ParseMoney( buffer, c );
						break;

					// Each of these currency signs starts a money literal that takes the digits,
					// commas and at most one dot after it.
					case '¢':
					case '£':
					case '¤':
					case '¥':
					case '৲':
					case '৳':
					case '฿':
					case '₠':
					case '₡':
					case '₢':
					case '₣':
					case '₤':
					case '₥':
					case '₦':
					case '₧':
					case '₨':
					case '₩':
					case '₪':
					case '₫':
					case '€':
					case '₭':
					case '₮':
					case '₯':
					case '₰':
					case '₱':
						nextToken = ParseMoney( buffer, c );
						break;

					case ',':
						nextToken = TokenId.Comma;
						break;

					case '@':
						nextToken = TokenId.AtSign;
						break;

					case '(':
						nextToken = TokenId.OpenParen;
						break;

					case ')':
						nextToken = TokenId.CloseParen;
						break;

					case '{':
						nextToken = TokenId.OpenBrace;
						break;

					case '}':
						nextToken = TokenId.CloseBrace;
						break;

					// [ opens a bracketed identifier ending at ]. A doubled ]] inside it stays
					// part of the name.
					case '[':
						nextToken = ParseBracketedString( buffer, c, ']' );
						break;

					case ':':
						nextToken = TokenId.Colon;
						break;

					case ';':
						nextToken = TokenId.Semicolon;
						break;

					case '=':
						nextToken = TokenId.Equality;
						break;

					case '+':
						nextToken = TokenId.Addition;
						while ( NextNonWhitespaceChar( buffer ) == '+' )
							SkipDuplicateChar( buffer, '+' );
						break;

					case '*':
						nextToken = TokenId.Multiplication;
						break;

					// Setting the flag here, before the end-of-method update, keeps it true after
					// this token, so the next line's first word is tested for GO and labels.
					case '\n':
						nextToken = TokenId.LineTerminator;
						_atLineStart = true;
						break;

					case '/':
						nextToken = TokenId.Division;
						break;

					case '-':
						nextToken = TokenId.Subtraction;
						break;

					case '\'':
						nextToken = ParseQuotedString( buffer, c );
						break;

					case '"':
						nextToken = _doubleQuotedStrings
							? ParseQuotedString( buffer, c )
							: ParseBracketedString( buffer, c, c );
						break;

					case '&':
						nextToken = TokenId.BitwiseAnd;
						break;

					case '|':
						nextToken = TokenId.BitwiseOr;
						break;

					case '^':
						nextToken = TokenId.BitwiseXor;
						break;

					case '~':
						nextToken = TokenId.BitwiseNot;
						break;

					case '%':
						nextToken = TokenId.PercentageSign;
						break;

					// Comparison operators may be separated from their second char by whitespace.
					case '>':
						// Whitespace between the two characters is allowed: "> =" is still
						// GreaterThanOrEqual, and SkipDuplicateChar consumes the gap and the '='
						// so the token spans both. The adjacent form ">=" was already caught by
						// the packed-pair switch.
						if ( NextNonWhitespaceChar( buffer ) == '=' )
						{
							nextToken = TokenId.GreaterThanOrEqual;
							SkipDuplicateChar( buffer, '=' );
							break;
						}
						nextToken = TokenId.GreaterThan;
						break;

					case '<':
						// Same rule as '>': "< =" and "< >" each become a single token covering
						// the whitespace.
						char afterLess = NextNonWhitespaceChar( buffer );
						if ( afterLess == '=' )
						{
							nextToken = TokenId.LessThanOrEqual;
							SkipDuplicateChar( buffer, '=' );
							break;
						}
						if ( afterLess == '>' )
						{
							nextToken = TokenId.Inequality;
							SkipDuplicateChar( buffer, '>' );
							break;
						}
						nextToken = TokenId.LessThan;
						break;

					case '!':
						// A '!' followed by none of =, > or < leaves nextToken Invalid.
						char afterBang = NextNonWhitespaceChar( buffer );
						if ( afterBang == '=' )
						{
							nextToken = TokenId.Inequality;
							SkipDuplicateChar( buffer, '=' );
							break;
						}
						if ( afterBang == '>' )
						{
							nextToken = TokenId.NotGreaterThan;
							SkipDuplicateChar( buffer, '>' );
							break;
						}
						if ( afterBang == '<' )
						{
							nextToken = TokenId.NotLessThan;
							SkipDuplicateChar( buffer, '<' );
						}
						break;

					// Digits reach here because they fail every earlier branch; any other leftover
					// character keeps the Invalid id.
					default:
						// Digits
						if ( c is >= '0' and <= '9' )
							nextToken = ParseNumeric(buffer, c);
						break;
				}
			}
		}

		// preserveWhitespace holds the flag as it was when this token began. A leading run of
		// whitespace or blank lines keeps it true, and any other token clears it.
		bool preserveWhitespace = _atLineStart;
		_atLineStart = preserveWhitespace
			&& ( nextToken is TokenId.LineTerminator or TokenId.Whitespace );

		return ( short )nextToken;
	}

	public override TokenType GetTokenType( short tokenId ) => ClassifyTokenId( ( TokenId )tokenId );

	/// <summary>
	/// The range arms run first. Ids strictly between 60 and 1772 are keywords, and of those, the
	/// ones strictly between 245 and 1771 are reserved: 100 is Keyword, 500 is ReservedKeyword and
	/// 1771 is Keyword. Ids strictly between 28 and 59 are operators, and only ids outside these
	/// ranges reach the named arms.
	/// </summary>
	private static TokenType ClassifyTokenId( TokenId tokenId ) => tokenId switch
	{
		// Keyword range.
		_ when ( short )tokenId > 60 && ( short )tokenId < 1772 =>
			( short )tokenId > 245 && ( short )tokenId < 1771 ? TokenType.ReservedKeyword : TokenType.Keyword,

		// Operator range.
		_ when ( short )tokenId > 28 && ( short )tokenId < 59 => TokenType.Operator,

		// Literals
		TokenId.StringLiteral
		or TokenId.IntegerLiteral
		or TokenId.RealLiteral => TokenType.Literal,

		TokenId.Whitespace => TokenType.Whitespace,
		TokenId.Identifier => TokenType.Identifier,
		TokenId.OpenParen => TokenType.OpenParen,
		TokenId.CloseParen => TokenType.CloseParen,
		TokenId.BracketedIdentifier => TokenType.Identifier,
		TokenId.MultiLineComment or TokenId.SingleLineComment => TokenType.Comment,
		TokenId.Dot => TokenType.Dot,
		TokenId.Semicolon => TokenType.Semicolon,

		_ => TokenType.Unclassified,
	};

	/// <summary>
	/// Consumes characters up to and including the next occurrence of <paramref name="expected"/>.
	/// </summary>
	private static void SkipDuplicateChar(TextBufferReader buffer, char expected )
	{
		// Reads at least one character and stops only after the expected one, so any whitespace
		// before it is swallowed into the current token.
		while ( buffer.Read() != expected )
			;
	}

	/// <summary>
	/// Scans forward from the current offset to the first non-whitespace character
	/// without advancing the buffer.
	/// </summary>
	private static char NextNonWhitespaceChar( TextBufferReader buffer )
	{
		// Peeks at successive positions without moving the buffer. When only whitespace remains it
		// returns ' ', which matches no operator character, so callers fall back to the
		// one-character token.
		for ( int i = 1; i <= buffer.Length - buffer.Offset; i++ )
		{
			var c = buffer.Peek( i );
			if ( !char.IsWhiteSpace( c ) )
				return c;
		}
		return ' ';
	}

	private TokenId ParseLetter( TextBufferReader buffer, char c )
	{
		TokenId tokenId;

		// Record start offset: c was already consumed by GetNextTokenId.
		int start = buffer.Offset - 1;
		// The terminator set lists only code points below 256 that are not letters, digits, #, $,
		// @ or _, so characters from 256 up are never terminators in it. The slice starts at c, so
		// value is the whole word, such as @count or #tmp.
		AdvancePastIdentifierBody( buffer, IdentifierTerminators );
		var value = buffer.Slice( start, buffer.Offset - start );

		// The look-ahead only compares characters and does not consume them.
		if ( value.Equals( "SQLSPALTER".AsSpan(), StringComparison.OrdinalIgnoreCase ) )
		{
			if ( LookAheadMatch( buffer, 4, "WARNINGS" ) )
				_doubleQuotedStrings = true;
			else if ( LookAheadMatch( buffer, 3, "NOWARNINGS" ) )
				_doubleQuotedStrings = false;
		}

		// GO and labels count only as the first word on a line, judged by the flag left by earlier
		// tokens. This check runs before the keyword lookup, so it wins over any keyword entry.
		if ( _atLineStart )
		{
			if ( value.Equals( "GO".AsSpan(), StringComparison.OrdinalIgnoreCase ) )
			{
				// Consume an optional repeat count after GO.
				bool hasCount = false;
				// For "GO 5", the spaces and the count 5 are consumed into this token. Digits are
				// read only after at least one space; in "GO5" the 5 was already part of the word,
				// so value is not GO at all.
				while ( buffer.Peek() == ' ' )
				{
					buffer.Read();
					hasCount = true;
				}
				if ( hasCount )
				{
					while ( true )
					{
						char p = buffer.Peek();
						if ( p is < '0' or > '9' ) break;
						buffer.Read();
					}
				}
				return TokenId.Go;
			}

			// A word at line start followed directly by ':' is a label. The colon is consumed so
			// it does not become a separate Colon token.
			if ( buffer.Peek() == ':' )
			{
				buffer.Read();
				return TokenId.LabelName;
			}
		}

		// Only words not found in the keyword lookup are typed by their first character.
		if ( KeywordLookup.TryGetValue( value, out var movedKeyword ) )
			return movedKeyword;

		// @name is a local variable, #name a temp object and $name a dollar identifier; everything
		// else is a plain Identifier.
		switch ( c )
		{
			case '@':
				tokenId = TokenId.LocalVar;
				break;

			case '#':
				tokenId = TokenId.TempVar;
				break;

			case '$':
				tokenId = TokenId.DollarIdentifier;
				break;

			default:
				tokenId = TokenId.Identifier;
				break;
		}

		return tokenId;
	}

	private static void ParseDecimalFraction( TextBufferReader buffer )
	{
		// Stops at the first non-digit, so for .5e3 only .5 is taken here.
		while ( buffer.Peek() is >= '0' and <= '9' )
		{
			buffer.Read();
		}
	}

	private static bool LookAheadMatch( TextBufferReader buffer, int start, string value )
	{
		if ( value.Length != start )
		{
			return false;
		}

		for ( int i = 0; i < start; i++ )
		{
			var c1 = buffer.Peek( i + 1 );
			var c2 = value[i];
			// Characters that differ are compared again after folding ASCII a-z to upper case, so
			// the match ignores ASCII case only.
			if ( c1 != c2 )
			{
				// ASCII upper-casing of both characters.
				if ( c1 is >= 'a' and <= 'z' ) c1 = ( char )( c1 - 32 );
				if ( c2 is >= 'a' and <= 'z' ) c2 = ( char )( c2 - 32 );

				if ( c1 != c2 )
				{
					return false;
				}
			}
		}

		return true;
	}

	private static bool IsLetterOrFuncChar( char c ) => char.IsLetter( c ) || c is '#' or '@' or '_';

	private static TokenId ParseMultiLineComment( TextBufferReader buffer )
	{
		ParseNestedMultiLineComment( buffer );
		return TokenId.MultiLineComment;
	}

	private static TokenId ParseNumeric( TextBufferReader buffer, char c )
	{
		// Check for 0xNNN hex literal.
		bool hex = c == '0' && buffer.Peek() is 'X' or 'x';

		// "0x1F" reads the x and the hex digits 1F and yields HexIntegerLiteral. A bare "0x"
		// yields the same id with no digits.
		if ( hex )
		{
			buffer.Read();
			SkipDigitRun( buffer, HexDigits );
			return TokenId.HexIntegerLiteral;
		}

		// Non-hex number: digits, optional fraction, optional exponent.
		SkipDigitRun( buffer, DecimalDigits );

		// For "42", the run stops at the next character, which is neither a dot nor an exponent
		// marker, so neither branch runs and the result is IntegerLiteral.
		char p = buffer.Peek();
		bool hasFraction = p == '.';
		if ( p == '.' || p == 'E' || p == 'e' )
		{
			buffer.Read();
			if ( hasFraction )
			{
				SkipDigitRun( buffer, DecimalDigits );
				p = buffer.Peek();
			}
			if ( p == 'E' || p == 'e' )
			{
				buffer.Read();
				char sign = buffer.Peek();
				if ( sign == '+' || sign == '-' ) buffer.Read();
				SkipDigitRun( buffer, DecimalDigits );
				hasFraction = true; // mark so the check below returns RealLiteral
			}
		}

		return hasFraction ? TokenId.RealLiteral : TokenId.IntegerLiteral;
	}

	/// <summary>
	/// Skips all characters belonging to <paramref name="search"/> in one
	/// vectorised pass.
	/// </summary>
	[MethodImpl(MethodImplOptions.AggressiveInlining)]
	private static void SkipDigitRun( TextBufferReader buffer, SearchValues<char> search )
	{
		// IndexOfAnyExcept gives the first character outside the set, or -1 when all remaining
		// text belongs to it; in that case everything left is skipped.
		var slice = buffer.SliceFromOffset();
		int idx = slice.IndexOfAnyExcept(search);
		buffer.Advance(idx < 0 ? slice.Length : idx);
	}

	private static TokenId ParseMoney( TextBufferReader buffer, char c )
	{
		// The currency sign is already consumed. Digits and commas are taken freely but only one
		// dot, so a second dot ends the literal: $1,000.50.3 stops just before the second dot.
		bool hasDecimal = false;

		while ( !buffer.IsAtEnd )
		{
			char d = buffer.Peek();

			if ( hasDecimal && d == '.' )
				break;

			hasDecimal |= d == '.';

			if ( d is <= '9' and >= '0'
				or ','
				or '.' )
			{
				buffer.Read();
			}
			else
			{
				break;
			}
		}

		return TokenId.MoneyLiteral;
	}

	private static TokenId ParseSingleLineComment( TextBufferReader buffer )
	{
		ParseSingleLineCommentToLf( buffer );
		return TokenId.SingleLineComment;
	}

	private static TokenId ParseQuotedString( TextBufferReader buffer, char delimiter )
	{
		// Trace for 'It''s' x after the opening quote: the first ' is found at index 2 and is
		// followed by another ', so that one is read as an escape and the scan continues. The next
		// ' is followed by a space, so the token ends there. A literal with no closing quote runs
		// to the end of the text and is still a StringLiteral.
		while ( buffer.Offset < buffer.Length )
		{
			var slice = buffer.SliceFromOffset();
			int index = slice.IndexOf(delimiter);

			if ( index < 0 )
			{
				buffer.Advance(slice.Length);
				return TokenId.StringLiteral;
			}

			// Advance past the delimiter; a doubled delimiter is an escaped quote.
			buffer.Advance(index + 1);

			if ( buffer.Peek() == delimiter )
				buffer.Read();
			else
				return TokenId.StringLiteral;
		}
		return TokenId.StringLiteral;
	}

	private static TokenId ParseBracketedString( TextBufferReader buffer, char first, char delimiter )
	{
		// Uses the same scan as ParseQuotedString: [a]]b] is one BracketedIdentifier, and an
		// unclosed one runs to the end of the text.
		while ( buffer.Offset < buffer.Length )
		{
			var slice = buffer.SliceFromOffset();
			int index = slice.IndexOf(delimiter);

			if ( index < 0 )
			{
				buffer.Advance( slice.Length );
				return TokenId.BracketedIdentifier;
			}

			// Advance past the delimiter; a doubled delimiter is an escaped one.
			buffer.Advance( index + 1 );

			if ( buffer.Peek() != delimiter )
				return TokenId.BracketedIdentifier;

			buffer.Read();
		}
		return TokenId.BracketedIdentifier;
	}
}
