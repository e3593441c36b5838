/*
 * Turns script text into tokens, each an id with a start and end offset, by calling the derived
 * lexer's GetNextTokenId repeatedly; that call reads one token and leaves the shared reader just
 * past it. Each token spans from where the previous one ended to the reader's new offset, so the
 * tokens tile the text without gaps. Tokens whose id is in the semantic ignored set are dropped
 * unless non-semantic tokens are kept, but the callback still sees every token. InitializeTokens
 * runs the scan, and the text and span helpers then map token ranges back to the source.
 */
using System.Buffers;
using System.Runtime.CompilerServices;
using System.Collections.Frozen;

namespace Parser.Base;

public abstract partial class BaseLexer 
{
    /// <summary>
    /// Gets the ID of the whitespace token based on the language syntax.
    /// </summary>
    public abstract short SpecificWhitespaceTokenId { get; }

    /// <summary>
    /// Non-null only when dynamic tokens are allowed, and its presence is what sends InternalParse
    /// down the dynamic path.
    /// </summary>
    protected List<Token> _tokenList = null;

    private Token[] _tokens;

    private readonly TextBufferReader _reader;

    /// <summary>
    /// Callback type for tokenization, handling syntax highlighting or other purposes.
    /// Parameters: lexer instance and parsed token.
    /// </summary>
    private readonly Action<BaseLexer, Token> _callback;
    
    /// <summary>
    /// Controls whether non-semantic tokens (defined by <see cref="GetSemanticIgnoredTokenIds"/>)
    /// are stored in <see cref="_tokens"/>. Set to true for lossless parsing (e.g., code formatting, refactoring).
    /// </summary>
    private readonly bool _keepNonSemanticTokens;

    /// <summary>
    /// Empty until a derived lexer sets it.
    /// </summary>
    private string _delimiter = string.Empty;

    protected abstract FrozenSet<short> GetSemanticIgnoredTokenIds();

    public abstract TokenType GetTokenType(short tokenId);

    protected abstract short GetNextTokenId(TextBufferReader reader);

    protected BaseLexer(string script, bool keepNonSemanticTokens) 
        : this(script, null, keepNonSemanticTokens)
    {
    }

    /// <summary>
    /// A null callback is allowed, because every call site invokes it with a null-conditional call.
    /// </summary>
    protected BaseLexer(string script, Action<BaseLexer, Token> callback, bool keepNonSemanticTokens, bool allowDynamicTokens = false)
    {
        var reader = new TextBufferReader(script);
        _reader = reader;
        _callback = callback;
        _keepNonSemanticTokens = keepNonSemanticTokens;

        if (allowDynamicTokens)
        {
            _tokenList = new List<Token>();
        }
    }

    private static readonly SearchValues<char> NamedEntityBody = SearchValues.Create("#ABCDEFGabcdefgBCDbcdLl'-;1234567890Xxagpt".AsSpan());
    /// <summary>
    /// Character sets for the whitespace skippers below: spaces and tabs only, and spaces, tabs and
    /// LF.
    /// </summary>
    private static readonly SearchValues<char> SpacesOnly = SearchValues.Create(" \t".AsSpan());
    private static readonly SearchValues<char> SpacesTabsAndLf = SearchValues.Create(" \t\n".AsSpan());

    /// <summary>
    /// Advances the reader past any span of chars not in <paramref name="nonIdentifierChars"/>
    /// starting at the reader's current offset. Returns the number of chars consumed.
    /// </summary>
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    protected static int AdvancePastIdentifierBody(TextBufferReader reader, SearchValues<char> nonIdentifierChars)
    {
        // With remaining text "abc+d" and '+' in the set, the index is 3 and three chars are
        // consumed; if no char from the set occurs, the whole rest of the text is consumed.
        var remaining = reader.SliceFromOffset();
        var localIdx = remaining.IndexOfAny(nonIdentifierChars);
        var advance = localIdx < 0 ? remaining.Length : localIdx;
        reader.Advance(advance);
        return advance;
    }

    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    protected static void ParseSingleLineCommentToCrLf(TextBufferReader reader)
    {
        // Steps over one char first, then stops just before the next CR or LF, or at the end of
        // the text, so the line break itself is left for the next token.
        reader.Advance();
        var remaining = reader.SliceFromOffset();
        var localIdx = remaining.IndexOfAny('\r', '\n');
        
        reader.Advance(localIdx < 0 ? remaining.Length : localIdx);
    }

    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    protected static void ParseSingleLineCommentToLf(TextBufferReader reader)
    {
        // Same as above, but only LF ends the comment, so a CR before it stays inside the comment.
        reader.Advance();
        var remaining = reader.SliceFromOffset();

        var localIdx = remaining.IndexOf('\n');
        reader.Advance(localIdx < 0 ? remaining.Length : localIdx);
    }

    /// <summary>
    /// Discards whether the comment was closed, so an unclosed comment simply runs to the end of
    /// the text.
    /// </summary>
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    protected static void ParseNestedMultiLineComment(TextBufferReader reader)
    {
        TryParseNestedMultiLineComment(reader);
    }

    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    protected static bool TryParseNestedMultiLineComment(TextBufferReader reader)
    {
        reader.Advance();
        var level = 1;

        while (!reader.IsAtEnd)
        {
            var remaining = reader.SliceFromOffset();
            var localIdx = remaining.IndexOfAny('/', '*');
            if (localIdx < 0)
            {
                reader.Advance(remaining.Length);
                return false;
            }

            // Reads one char and peeks at the next; a matched two-char pair is consumed whole, so
            // its second char is never tested again.
            reader.Advance(localIdx);
            var ch = reader.Read();

            if (ch == '/' && reader.Peek() == '*')
            {
                reader.Advance();
                level++;
                continue;
            }

            if (ch == '*' && reader.Peek() == '/')
            {
                reader.Advance();
                if (--level == 0) return true;
            }
        }

        return false;
    }
    
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    protected static void ParseWhitespaceExcludingCrLf(TextBufferReader reader)
    {
        // For example, "  \tx" stops at 'x' after three chars; CR and LF both end the run.
        var remaining = reader.SliceFromOffset();
        var localIdx = remaining.IndexOfAnyExcept(SpacesOnly);
        reader.Advance(localIdx < 0 ? remaining.Length : localIdx);
    }

    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    protected static void ParseWhitespaceExcludingLf(TextBufferReader reader)
    {
        // LF is skipped too, so "\n  \r" stops at the CR after three chars.
        var remaining = reader.SliceFromOffset();
        var localIdx = remaining.IndexOfAnyExcept(SpacesTabsAndLf);
        reader.Advance(localIdx < 0 ? remaining.Length : localIdx);
    }
    
    /// <summary>
    /// Gets or sets the array of tokenized elements from the source text.
    /// </summary>
    public Token[] Tokens
    {
        get => _tokens;

        protected set => _tokens = value;
    }

    /// <summary>
    /// Access to the text buffer reader.
    /// </summary>
    protected internal TextBufferReader Reader => _reader;

    public string GetText() => _reader.Text;

    public string GetText(Token token) => _reader.Substring(token.TextRange);

    public string GetText(TextRange range) => _reader.Substring(range);

    /// <summary>
    /// Returns a ReadOnlySpan over the source text for the given range.
    /// Zero-allocation alternative to GetText for scanning/matching purposes.
    /// </summary>
    public ReadOnlySpan<char> GetSpan(TextRange range) => _reader.SliceRange(range);

    /// <summary>
    /// Returns the line number of the character at <paramref name="range"/>.
    /// Computed on demand by counting newlines before the range start; useful for
    /// error reporting where the path is cold.
    /// </summary>
    public int StartingLine(TextRange range) => _reader.CountNewlinesBefore(range);
    
    /// <summary>
    /// Retrieves the token at the specified index in the token stream.
    /// </summary>
    /// <param name="index"> The zero-based index of the token to retrieve. The index must be within
    /// the bounds of the token array.</param>
    /// <returns>The <see cref="Token"/> located at the specified index.</returns>
    public Token this[int index] => this.Tokens[index];

    /// <summary>
    /// Gets the total number of tokens currently contained in the collection.
    /// </summary>
    public int TokenCount => this.Tokens.Length;

    /// <summary>
    /// The reader is not rewound here; scanning continues from the reader's current offset.
    /// </summary>
    protected void InitializeTokens()
    {
        InternalParse(_reader);
    }

    /// <summary>
    /// A non-null token list means dynamic tokens were requested at construction; otherwise the
    /// static path is used.
    /// </summary>
    private void InternalParse(TextBufferReader reader)
    {
        if (_tokenList == null)
            DoStaticParse(reader);
        else 
            DoDynamicParse(reader);
    }

    /// <summary>
    /// Returns 0 when the token array is empty.
    /// </summary>
    protected short LastTokenId => this.Tokens.Length > 0 ? this.Tokens[^1].Id : (short)0;

    /// <summary>
    /// Gets or sets the delimiter.
    /// </summary>
    public virtual string Delimiter
    {
        get => _delimiter;
        protected set => _delimiter = value;
    }
    
    /// <summary>
    /// Gets the index of the token that contains the specified character offset.
    /// </summary>
    /// <remarks>
    /// This method performs an O(n) search through the token array to find which token
    /// contains the given offset. For frequently called scenarios, consider caching results.
    /// </remarks>
    /// <param name="rangeOffset">The character offset to search for within the token ranges.</param>
    /// <returns>The zero-based index of the token containing the offset; -1 if no token contains the offset.</returns>
    public int GetTokenIndex(int rangeOffset)
    {
        for (var i = 0; i < Tokens.Length; i++)
        {
            if (Tokens[i].TextRange.Contains(rangeOffset))
                return i;
        }
        return -1; // Not found
    }

    /// <summary>
    /// Tokenizes the remaining text into <paramref name="buffer"/> and returns the number of tokens written.
    /// </summary>
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    private int TokenizeInto(Span<Token> buffer, int capacity, ReadOnlySpan<char> source, TextBufferReader reader)
    {
        // start marks where the current token begins and becomes the reader offset after each
        // token, so every token covers exactly the chars GetNextTokenId consumed.
        var start = 0;
        var ignored = GetSemanticIgnoredTokenIds();
        var count = 0;
        try
        {
            while (reader.Offset < reader.Length)
            {
                var id = GetNextTokenId(reader);
                var token = new Token(id, start, reader.Offset);
                // The callback receives each token even when it is filtered out of the buffer, and
                // only stored tokens raise count.
                if (_keepNonSemanticTokens || !ignored.Contains(id))
                    buffer[count++] = token;
                _callback?.Invoke(this, token);
                start = reader.Offset;
            }
            return count;
        }
        catch (Exception)
        {
            // When count has reached capacity, the failure is replaced by a new exception whose
            // message includes the source text, the token count and the text length; any other
            // exception is rethrown with throw, which keeps its stack trace.
            if (count >= capacity)
            {
                throw new Exception(string.Concat(
                    StringResolver.GetString(-322505127),
                    source.ToString(),
                    StringResolver.GetString(-322505091),
                    count.ToString(StringResolver.GetString(-322505117)),
                    StringResolver.GetString(-322508392),
                    reader.Text.Length.ToString(StringResolver.GetString(-322505117)),
                    StringResolver.GetString(-322508414)));
            }
            throw;
        }
    }

    /// <summary>
    /// Same scan as TokenizeInto, but it appends to the growable list, so there is no capacity
    /// limit; it stops when the reader reports its end.
    /// </summary>
    private void DoDynamicParse(TextBufferReader reader)
    {
        var start = 0;
        var ignored = GetSemanticIgnoredTokenIds();
        while (!reader.IsAtEnd)
        {
            var id = GetNextTokenId(reader);
            var token = new Token(id, start, reader.Offset);
            if (_keepNonSemanticTokens || !ignored.Contains(id))
                _tokenList.Add(token);
            _callback?.Invoke(this, token);
            start = reader.Offset;
        }
    }
}
