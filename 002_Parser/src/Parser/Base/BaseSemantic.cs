/*
 * Drives a recursive-descent parser over the lexer's token array through a three-part cursor:
 * Offset, the current token at that index, and the look-ahead token one past it. Every move
 * (Advance, Backtrack, GoToOffset, GoToEnd) rewrites all three together. The cursor starts before
 * the first token, at Offset -1, with the first token already as look-ahead. Derived parsers
 * implement the Match methods, test upcoming tokens by id or by case-insensitive text, consume
 * them with Advance and back up on failure, while unrecognized tokens are merged into error ranges
 * and flushed to a compilation unit.
 */
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using System.Collections.Frozen;
using Parser.Base.Interfaces.Ast;

namespace Parser.Base;

/// <summary>
/// Provides the foundational infrastructure for semantic analysis of compiled source code, managing token
/// navigation, error tracking and source context for building abstract syntax trees (ASTs).
/// </summary>
/// <remarks>BaseSemantic offers core functionality for parsing and analyzing compilation units, enabling derived
/// classes to traverse tokens, detect and report syntax errors, and access precise source locations.
/// All navigation and error reporting use token indices and ranges, supporting error recovery and position
/// tracking. Thread safety is not guaranteed; instances should be used within a single analysis context.</remarks>
public abstract class BaseSemantic
{
    /// <summary>
    /// Holds the current token in the semantic analysis pipeline.
    /// </summary>
    private Token _token;
    
    /// <summary>
    /// Holds the look-ahead token used during semantic analysis.
    /// </summary>
    private Token _lookAheadToken;

    protected BaseCompilationUnit CompilationUnit;
    
    private readonly BaseLexer _lex;

    /// <summary>
    /// Scratch buffer for LookAheadLowerSpan, created on first use and only ever replaced by a
    /// larger one.
    /// </summary>
    private char[] _lowerScratch;

    /// <summary>
    /// Backing field for CurrentUnit.
    /// </summary>
    private BaseCompilationUnit _unit;

    public abstract bool MatchCompilationUnit(out BaseCompilationUnit unit);

    public abstract bool MatchStatement(out IStatement statement);

    public abstract bool MatchExpression(out IExpression expression);

    /// <summary>
    /// Offset starts at -1 and the current token stays default, so the first Advance makes token 0
    /// current; with no tokens, the look-ahead is the null token.
    /// </summary>
    protected BaseSemantic(BaseLexer lex)
    {
        _lex = lex;
        SetLookAheadToken(Lex.TokenCount > 0 ? Lex[0] : Token.NullValue);
    }
    
    /// <summary>
    /// Gets the position of the current token in the input sequence, expressed as a zero-based token index.
    /// </summary>
    protected int Offset { get; private set; } = -1;
    
    private void SetOffset(int value) => this.Offset = value;

    /// <summary>
    /// Gets the current token being processed by the lexer or parser.
    /// </summary>
    public Token Token => _token;
    
    private void SetToken(Token value) => _token = value;

    /// <summary>
    /// Gets the token that immediately follows the current token in the input stream.
    /// </summary>
    public Token LookAheadToken => _lookAheadToken;

    private void SetLookAheadToken(Token value) => _lookAheadToken = value;

    /// <summary>
    /// Gets the lexer associated with this instance.
    /// </summary>
    protected BaseLexer Lex => _lex;
    
    /// <summary>
    /// Compares ids only, so any token that carries the null token's id counts as absent.
    /// </summary>
    protected bool HasLookAheadToken => !(LookAheadToken.Id == Token.NullValue.Id);

    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    protected Token GetLookAheadToken(int nr)
    {
        // nr is relative to the look-ahead: nr 0 is index Offset + 1 and nr 1 the token after it.
        // With Offset 4, nr 1 reads index 6, and indexes outside the array give the null token
        // instead of throwing.
        var index = Offset + 1 + nr;
        if (index < 0 || index >= Lex.TokenCount)
            return Token.NullValue;
        return Lex[index];
    }

    protected short GetLookAheadTokenId(int nr) => GetLookAheadToken(nr).Id;

    protected string GetLookAheadTokenText(int nr) => GetLookAheadToken(nr).Text(Lex);
    
    /// <summary>
    /// Returns a span of look-ahead tokens without allocating.
    /// </summary>
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    protected ReadOnlySpan<Token> GetLookAheadSpan(int maxCount)
    {
        // Example: Offset 2, 5 tokens and maxCount 4 give start 3 and available 2, so a span of 2
        // tokens; past the end an empty span is returned. The span views the lexer's array
        // directly.
        var start = Offset + 1;
        int available = Lex.TokenCount - start;
        if (available <= 0 || start < 0) return default;
        int count = available < maxCount ? available : maxCount;
        return Lex.Tokens.AsSpan(start, count);
    }

    /// <summary>
    /// Compares a token ID against an expected ID. Eliminates token.Id redundancy in comparison code.
    /// </summary>
    protected static bool TokenIs(Token token, short id) => token.Id == id;

    protected static bool TokenIs(short tokenId, short id) => tokenId == id;

    
    /// <summary>
    /// Gets the text of the current token as a string.
    /// </summary>
    protected string TokenText => Lex.GetText(this.Token);

    /// <summary>
    /// Gets the text of the look-ahead token, or empty string if at end.
    /// </summary>
    public string LookAheadTokenText => IsAtEnd ? string.Empty : Lex.GetText(this.LookAheadToken.TextRange);

    /// <summary>
    /// Empty once IsAtEnd holds, so no range is read from the null token.
    /// </summary>
    internal protected ReadOnlySpan<char> LookAheadSpan => IsAtEnd ? string.Empty.AsSpan() : _lex.GetSpan(LookAheadToken.TextRange);
    
    /// <summary>
    /// Extracts the look-ahead token's text as a lowercased <see cref="ReadOnlySpan{T}"/> into the caller-supplied buffer,
    /// and returns a span over the written portion. Intended for keyword-matching switches:
    /// <code>switch (LookAheadLower(stackalloc char[16])) { case "select": ... }</code>
    /// The returned span is aliased onto <paramref name="buffer"/> — do not store it past the current statement.
    /// </summary>
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    internal protected ReadOnlySpan<char> LookAheadLower(Span<char> buffer)
    {
        // ToLowerInvariant returns -1 when the buffer is shorter than the token text, and that
        // case yields an empty span, so a 16-char buffer never matches a longer word.
        if (IsAtEnd) return default;
        var written = LookAheadSpan.ToLowerInvariant(buffer);
        return written < 0 ? default : buffer[..written];
    }
    
    /// <summary>
    /// Returns a lowercased span of the current look-ahead token's text, backed by a reusable per-instance buffer.
    /// The result is valid until the next <see cref="LookAheadLowerSpan"/> access — do not store it across statement boundaries.
    /// </summary>
    internal protected ReadOnlySpan<char> LookAheadLowerSpan
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get
        {
            if (IsAtEnd) return default;
            var source = LookAheadSpan;
            if (source.IsEmpty) return default;

            // The buffer grows to at least the token length and at least double its old size,
            // starting at 32: a 40-char token first gives 40, then a 50-char token gives 80.
            var buffer = _lowerScratch;
            if (buffer == null || buffer.Length < source.Length)
            {
                buffer = new char[Math.Max(source.Length, buffer == null ? 32 : buffer.Length * 2)];
                _lowerScratch = buffer;
            }

            var written = source.ToLowerInvariant(buffer);
            return written < 0 ? default : buffer.AsSpan(0, written);
        }
    }

    /// <summary>
    /// True once the current token is the last one or the cursor has moved past it; with no tokens,
    /// Offset -1 already satisfies it.
    /// </summary>
    public bool IsAtEnd => Offset >= Lex.TokenCount - 1;


    /// <summary>
    /// Moves back a single token in the processing sequence.
    /// </summary>
    protected void Backtrack()
    {
        // At Offset -1 the cursor stays put; in either case the current and look-ahead tokens are
        // reloaded from the offset.
        if (Offset >= 0)
            SetOffset(Offset - 1);
        SetToken(Offset >= 0 ? Lex[Offset] : Token.NullValue);
        SetLookAheadToken(GetLookAheadToken(0));
    }

    protected void Backtrack(byte n)
    {
        // When fewer than n tokens lie behind, the offset is left unchanged rather than clamped to
        // 0, but the tokens are still reloaded.
        if (Offset >= n)
            SetOffset(Offset - n);
        SetToken(Offset >= 0 ? Lex[Offset] : Token.NullValue);
        SetLookAheadToken(GetLookAheadToken(0));
    }

    /// <summary>
    /// Advances the internal position by one token, updating the current and look-ahead tokens.
    /// </summary>
    /// <remarks>If the end of the token stream is reached, this method sets both the current and look-ahead
    /// tokens to their null or end values as appropriate. This method should be called when moving forward in a
    /// token-based parsing or processing context.</remarks>
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    public void Advance()
    {
        // Single local read of the token array replaces N `this.Lex.Tokens`
        // reloads (one per index reference). BaseLexer.Tokens is a settable
        // property that cannot be hoisted across calls the JIT can't see.
        var tokens = Lex.Tokens;
        int newOffset = Offset + 1;
        int count = tokens.Length;

        // The unsigned compare also catches a negative index. Past the end, the offset is parked
        // at the token count, one beyond the last index, so IsAtEnd stays true and
        // GetLookAheadToken keeps returning the null token.
        if ((uint)newOffset >= (uint)count)
        {
            SetOffset(count);
            SetToken(Token.NullValue);
            SetLookAheadToken(Token.NullValue);
            return;
        }

        SetOffset(newOffset);
        SetToken(tokens[newOffset]);
        int lookAheadIdx = newOffset + 1;
        SetLookAheadToken((uint)lookAheadIdx < (uint)count ? tokens[lookAheadIdx] : Token.NullValue);
    }

    public void Advance(int n)
    {
        // Moves the offset n - 1 ahead and lets Advance take the last step, so the tokens are
        // loaded once: from Offset 3, n 2 gives 4 and then 5. With n 0 it goes back one and
        // forward one, leaving the position unchanged.
        SetOffset(Offset + (n - 1));
        Advance();
    }

    protected void GoToOffset(int offset)
    {
        // Offset -1 gives the null current token, as before the first Advance; the look-ahead is
        // recomputed from the new offset.
        SetOffset(offset);
        SetToken(Offset >= 0 ? Lex[Offset] : Token.NullValue);
        SetLookAheadToken(GetLookAheadToken(0));
    }

    protected void GoToEnd()
    {
        // Leaves the offset on the last index, where IsAtEnd is true, but sets both tokens to the
        // null token instead of loading the last one.
        SetOffset(this.Lex.TokenCount - 1);
        SetToken(Token.NullValue);
        SetLookAheadToken(Token.NullValue);
    }

    public BaseCompilationUnit Parse()
    {
        // The success flag from MatchCompilationUnit is ignored; the result is whatever the
        // derived parser put in the out parameter.
        MatchCompilationUnit(out var unit);
        return unit;
    }

    // test if a word is next in the token stream
    protected bool LookAheadIs(string text) => HasLookAheadToken && this.LookAheadSpan.Equals(text.AsSpan(), StringComparison.OrdinalIgnoreCase);

    /// <summary>
    /// Ordinal and case-insensitive; false at once when there is no look-ahead token, and the first
    /// match ends the loop.
    /// </summary>
    protected bool LookAheadIsAny(params ReadOnlySpan<string> arr)
    {
        if (!HasLookAheadToken) return false;
        var span = LookAheadSpan;
        for (var i = 0; i < arr.Length; i++)
        {
            if (span.Equals(arr[i].AsSpan(), StringComparison.OrdinalIgnoreCase))
                return true;
        }
        return false;
    }

    /// <summary>
    /// Tests the token after the look-ahead, GetLookAheadToken(1), and an invalid token there never
    /// matches.
    /// </summary>
    protected bool LookAhead2Is(string text)
    {
        var t = GetLookAheadToken(1);
        return t.IsValid && this.Lex.GetSpan(t.TextRange).Equals(text.AsSpan(), StringComparison.OrdinalIgnoreCase);
    }

    protected bool LookAhead2IsAny(params ReadOnlySpan<string> arr)
    {
        var t = GetLookAheadToken(1);
        if (!t.IsValid) return false;
        var span = this.Lex.GetSpan(t.TextRange);
        for (var i = 0; i < arr.Length; i++)
        {
            if (span.Equals(arr[i].AsSpan(), StringComparison.OrdinalIgnoreCase))
                return true;
        }
        return false;
    }

    /// <summary>
    /// Checks if the token at the given lookahead position matches the specified token ID.
    /// n=1 is the first lookahead token, n=2 second, n=3 third.
    /// </summary>
    protected bool IsAheadN(short tokenId, int n) => GetLookAheadTokenId(n - 1) == tokenId;

    /// <summary>
    /// Uses the same numbering as IsAheadN, so n 1 is the look-ahead token's text.
    /// </summary>
    protected string TextAheadN(int n) => GetLookAheadTokenText(n - 1);

    /// <summary>
    /// Checks if the token at the second lookahead position matches the specified token ID.
    /// </summary>
    protected bool Ahead2(short tokenId) => IsAheadN(tokenId, 2);

    /// <summary>
    /// Checks if the token at the third lookahead position matches the specified token ID.
    /// </summary>
    protected bool Ahead3(short tokenId) => IsAheadN(tokenId, 3);

    /// <summary>
    /// The alternate lookup tests the look-ahead span against a string set without building a
    /// string.
    /// </summary>
    protected bool AheadAnyOf(FrozenSet<string>.AlternateLookup<ReadOnlySpan<char>> lookup) =>
        this.HasLookAheadToken && lookup.Contains(this.LookAheadSpan);

    /// <summary>
    /// Indexes the array by the look-ahead id, so the array must be longer than every id that can
    /// appear there, the null token's included.
    /// </summary>
    protected bool AheadAnyFromSet(bool[] tokenSet) => tokenSet[this.LookAheadToken.Id];

    protected BaseCompilationUnit CurrentUnit
    {
        get => _unit;
        set => _unit = value;
    }

    /// <summary>
    /// Handles syntax error recovery by skipping and accumulating unrecognized tokens in parsing contexts.
    /// </summary>
    /// <remarks>Use this method in parser implementations that require error recovery and deferred error
    /// reporting. The method accumulates contiguous unrecognized tokens into a single error range, allowing for more
    /// efficient and user-friendly error handling. Callers should track error ranges across multiple calls to use
    /// methods such as FlushErrors for batch error reporting.</remarks>
    /// <param name="errorRangeStart">A reference to an integer that tracks the starting offset of the current unrecognized token sequence. If set to -1
    /// on entry, the method initializes it to the start of the first unrecognized token. On exit, this value is updated
    /// to reflect the start of the current error range for use in subsequent calls or error reporting.</param>
    /// <param name="errorRangeEnd">A reference to an integer that tracks the end offset of the current unrecognized token sequence. On exit, this value
    /// is updated to mark the end of the unrecognized tokens handled so far, ensuring contiguous error ranges are
    /// accumulated for later error reporting.</param>
    protected void SkipUnrecognizedToken(ref int errorRangeStart, ref int errorRangeEnd)
    {
        // The range opens at the look-ahead token because that is the token Advance is about to
        // consume.
        if (errorRangeStart == -1)
            errorRangeStart = errorRangeEnd = LookAheadToken.StartOffset;
        // At the end no move happens, so the current token is measured again.
        if (!this.IsAtEnd)
            Advance();

        // Whitespace tokens never extend the range, so it ends at its last non-whitespace token,
        // and Math.Max keeps the end from shrinking. Example: skipping "foo" at 10–13, a space and
        // "bar" at 14–17 gives 10–17.
        if (this.Lex.GetTokenType(this.Token.Id) is not TokenType.Whitespace)
            errorRangeEnd = Math.Max(errorRangeEnd, this.Token.EndOffset);
    }
    
    /// <summary>
    /// Reports the current accumulated syntax error range and resets the error tracking range for subsequent syntax
    /// error detection on the specified compilation unit.
    /// </summary>
    /// <remarks>This method is typically used in syntax analysis or recovery scenarios to flush accumulated
    /// error information and update the error tracking range for the next set of syntax errors. It should be called
    /// after a contiguous block of syntax errors has been detected and before continuing with error recovery or
    /// compilation.</remarks>
    /// <param name="unit">The compilation unit to which the reported syntax error range will be attributed. When null, nothing is reported.</param>
    /// <param name="errorRangeStart">A reference to an integer that specifies the start offset of the syntax error range to report. Set to -1 to
    /// indicate no pending error range; otherwise, this value is updated to mark the beginning of the next tracked
    /// error range.</param>
    /// <param name="errorRangeEnd">A reference to an integer that specifies the end offset of the syntax error range to report. This value is
    /// updated to mark the end of the next tracked error range.</param>
    protected void FlushErrors(BaseCompilationUnit unit, ref int errorRangeStart, ref int errorRangeEnd)
    {
        // This method flushes the accumulated unrecognized token range
        // and resets it for the next contiguous block

        if (errorRangeStart == -1)
            return; // No pending error range to flush

        // A range whose start is not below its end is dropped, as is any range when unit is null.
        // The reset below leaves the start at the look-ahead offset rather than -1, so the next
        // SkipUnrecognizedToken keeps that start.
        if (errorRangeStart < errorRangeEnd && unit != null)
        {
            var range = new TextRange(errorRangeStart, errorRangeEnd);
            ReportSyntaxError(unit, range);
        }

        // Reset for the next contiguous block
        errorRangeStart = errorRangeEnd = LookAheadToken.StartOffset;
    }

    protected static void ReportSyntaxError(BaseCompilationUnit unit, TextRange textRange) => unit.AddSyntaxError(textRange);

    /// <summary>
    /// Ends at the current token, the last one consumed: a statement starting at offset 5 whose
    /// last token ends at 20 gives 5–20.
    /// </summary>
    protected TextRange RangeFrom(int startOffset) => new(startOffset, this.Token.EndOffset);

    /// <summary>
    /// from and to count from the current offset, not the look-ahead: with Offset 5, (0, 2) spans
    /// from token 5's start to token 7's end.
    /// </summary>
    public TextRange TokenRange(int from, int to)
    {
        var f = Lex[this.Offset + from];
        var t = Lex[this.Offset + to];
        return new(f.StartOffset, t.EndOffset);
    }

    public string GetText(TextRange range) => Lex.GetText(range);
}
