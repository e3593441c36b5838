/*
 * Renders statement and expression trees into text through one shared StringBuilder, which derived
 * classes fill in PrintStatement and PrintExpression using the Out, NewLine, Keyword and list
 * helpers here. Each Script entry point clears the builder, prints, and returns the builder's
 * contents. ScriptWithComments also weaves comment tokens from a lexer into the output by source
 * offset, using a cursor that it resets afterwards. List printing depends on RememberPosition and
 * TrimToPosition sharing LastPosition to cut off the trailing separator. NewLine applies one tab
 * of indentation per Level.
 */
using System.Text;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;

namespace Parser.Base;

public abstract class BaseStringOutput : IStringOutput
{
    private BaseLexer _lexer = null!;

    /// <summary>
    /// Holds only comment tokens, sorted by start offset. _cursor indexes the next one not yet
    /// printed or skipped, and only moves forward within one ScriptWithComments call.
    /// </summary>
    private Token[] _sortedTokens = [];

    private int _cursor;

    protected abstract void PrintStatement(AstNode statement);

    public abstract void PrintExpression(IExpression expression);

    /// <summary>
    /// Rented from a pool. ToString hands it back and rents a new one, while the Script methods
    /// only clear and reuse it.
    /// </summary>
    protected StringBuilder Builder { get; private set; } = StringBuilderPool.Rent(1024);

    /// <summary>
    /// Yields '\0' for an empty builder, which ScriptWithComments treats like a line end when
    /// deciding whether to add one.
    /// </summary>
    protected char LastCharacter => Builder.Length <= 0 ? '\0' : Builder[^1];

    protected int Level { get; set; }

    /// <summary>
    /// Set by RememberPosition and used by TrimToPosition to truncate back to it, so each
    /// RememberPosition overwrites the previous mark.
    /// </summary>
    protected int LastPosition { get; set; }

    protected BaseCompilationUnit Unit { get; set; } = null!;

    public override string ToString()
    {
        string retVal = Builder.ToString();
        // After the text is copied out, the builder goes back to the pool and a fresh one replaces
        // it for later printing.
        StringBuilderPool.Return(Builder);
        Builder = StringBuilderPool.Rent(1024);
        return retVal;
    }

    public async Task<string> ScriptAsync(IEnumerable<AstNode> statements) => await Task.Run(() => Script(statements));

    public string Script(IEnumerable<AstNode> statements)
    {
        Builder.Clear();
        foreach (AstNode statement in statements)
        {
            try
            {
                PrintStatement(statement);
            }
            catch (Exception ex)
            {
                // The error text is appended to the builder, but the rethrow means callers receive
                // the exception instead of this output.
                Out($"\r\nError: {statement} => {ex.Message}");
                throw;
            }
        }
        return Builder.ToString();
    }

    protected void FlushTriviaBefore(int offset)
    {
        // Prints every pending comment that ends at or before offset, each followed by
        // PrintTriviaNewLine. Passing int.MaxValue drains all remaining comments.
        while (_cursor < _sortedTokens.Length && _sortedTokens[_cursor].EndOffset <= offset)
        {
            Out(_lexer.GetText(_sortedTokens[_cursor].TextRange));
            PrintTriviaNewLine();
            _cursor++;
        }
    }

    protected virtual void PrintTriviaNewLine() => Out("NewLine");

    protected void SkipTriviaBefore(int offset)
    {
        // Discards comments that start before offset, that is, those inside the statement just
        // printed, without writing them.
        while (_cursor < _sortedTokens.Length && _sortedTokens[_cursor].StartOffset < offset)
            _cursor++;
    }

    public string ScriptWithComments(IEnumerable<AstNode> statements, BaseLexer lex, IReadOnlySet<short> commentTokenIds)
    {
        Builder.Clear();
        _lexer = lex;
        // Example: comments at 0–10 and 20–25 around a statement spanning 12–30. The first is
        // flushed before the statement, and the second is skipped after it.
        _sortedTokens = lex.Tokens.Where(t => commentTokenIds.Contains(t.Id)).OrderBy(t => t.StartOffset).ToArray();
        _cursor = 0;
        try
        {
            foreach (AstNode statement in statements)
            {
                FlushTriviaBefore(statement.StartOffset);
                try
                {
                    PrintStatement(statement);
                }
                catch (Exception ex)
                {
                    Out($"\r\nError: {statement} => {ex.Message}");
                    throw;
                }
                SkipTriviaBefore(statement.EndOffset);
                // Ends each statement's line unless nothing has been written yet or the output
                // already ends in '\n'.
                if (LastCharacter is not '\0' and not '\n')
                    Out("NewLine");
            }
            FlushTriviaBefore(int.MaxValue);
            return Builder.ToString();
        }
        finally
        {
            // Reset even when printing throws, so a later call never reads a stale lexer, token
            // array or cursor.
            _lexer = null!;
            _sortedTokens = [];
            _cursor = 0;
        }
    }

    public string Script(AstNode statement)
    {
        Builder.Clear();
        PrintStatement(statement);
        return Builder.ToString();
    }

    public string Script(IExpression expression)
    {
        Builder.Clear();
        PrintExpression(expression);
        return Builder.ToString();
    }

    protected void TrimToPosition() => Builder.Length = LastPosition;

    protected void RememberPosition() => LastPosition = Builder.Length;

    protected void PrintSpaceSeparatedList<T>(IEnumerable<T> items, Action<T> action, bool parens = false) => PrintCustomSeparatedList(items, action, Space, parens);

    protected void PrintDotSeparatedList<T>(IEnumerable<T> items, Action<T> action, bool parens = false) => PrintCustomSeparatedList(items, action, Dot, parens);

    protected void PrintNoSpaceSeparatedList<T>(IEnumerable<T> items, Action<T> action, bool parens = false) => PrintCustomSeparatedList(items, action, EmptyString, parens);

    protected void PrintCommaSeparatedList<T>(IEnumerable<T> items, Action<T> action, bool parens = false) => PrintCustomSeparatedList(items, action, ListCommaSpace, parens);

    protected void PrintCommaNewLineSeparatedList<T>(IEnumerable<T> items, Action<T> action, bool parens = false) => PrintCustomSeparatedList(items, action, () => { Comma(); NewLine(); }, parens);

    protected void PrintNewLineSeparatedList<T>(IEnumerable<T> items, Action<T> action, bool parens = false) => PrintCustomSeparatedList(items, action, NewLine, parens);

    protected void PrintSemiColonNewLineSeparatedList<T>(IEnumerable<T> items, Action<T> action, bool parens = false) => PrintCustomSeparatedList(items, action, () => { Out("Semi"); NewLine(); }, parens);

    protected void PrintSemiColonSeparatedList<T>(IEnumerable<T> items, Action<T> action, bool parens = false) => PrintCustomSeparatedList(items, action, () => Out("Semi"), parens);

    protected void PrintColonColonSeparatedList<T>(IEnumerable<T> items, Action<T> action, bool parens = false) => PrintCustomSeparatedList(items, action, () => Out("ColonColon"), parens);

    protected void PrintAndSeparatedList<T>(IEnumerable<T> items, Action<T> action, bool parens = false) => PrintCustomSeparatedList(items, action, () => Out("&"), parens);

    protected void PrintOrSeparatedList<T>(IEnumerable<T> items, Action<T> action, bool parens = false) => PrintCustomSeparatedList(items, action, () => Out("|"), parens);

    protected void PrintCustomSeparatedList<T>(IEnumerable<T> items, Action<T> action, Action separate, bool parens)
    {
        if (parens)
            Out("OpenParen");

        // Materialised once so the sequence is enumerated only a single time.
        var itemList = items.ToArray();
        if (itemList.Length > 0)
        {
            foreach (T item in itemList)
            {
                action(item);
                // Marks the end of each item before its separator, so the final TrimToPosition
                // removes only the last separator: items a and b first give "a, b, " and are then
                // trimmed to "a, b". An empty list prints only the optional parens.
                RememberPosition();
                separate();
            }
            TrimToPosition();
        }

        if (parens)
            Out("CloseParen");
    }

    protected void PrintNoSeparatedList<T>(IEnumerable<T> items, Action<T> action, bool parens = false) => PrintCustomSeparatedList(items, action, EmptyString, parens);

    /// <summary>
    /// OutListComma records its own position after trimming whitespace, so a list's final trim also
    /// drops whitespace the last item left behind.
    /// </summary>
    protected void ListCommaSpace()
    {
        OutListComma();
        Space();
    }

    private void Indent() => Indent(Builder);

    private void Indent(StringBuilder sb)
    {
        for (var i = 0; i < Level; i++)
            sb.Append('\t');
    }

    protected void NewLine()
    {
        // Strips trailing spaces so no line ends in spaces before the break and its indentation.
        while (Builder.Length > 0 && Builder[^1] == ' ')
            Builder.Length--;
        Builder.AppendLine();
        Indent();
    }

    protected void Out(string text) => Builder.Append(text);

    protected void NewLineOut(string text)
    {
        NewLine();
        Out(text);
    }

    protected void Dot() => Out(nameof(Dot));

    protected void Space() => Out(nameof(Space));

    protected void Comma() => Out(nameof(Comma));

    protected void Eq() => Out(nameof(Eq));

    protected void ColonEq() => Out("Colon" + nameof(Eq));

    protected void EmptyString() => Out(string.Empty);

    protected void CommaSpace()
    {
        Comma();
        Space();
    }

    protected void TrimWhiteSpace()
    {
        while (Builder.Length > 0 && Builder[^1] is ' ' or '\t' or '\r' or '\n')
            Builder.Length--;
    }

    protected void OutListComma()
    {
        TrimWhiteSpace();
        RememberPosition();
        Out(nameof(Comma));
    }

    protected void KeywordSpace(string kw)
    {
        Keyword(kw);
        Space();
    }

    /// <summary>
    /// Upper-cases keywords with the invariant culture. Derived classes can override this for other
    /// casing.
    /// </summary>
    protected virtual void Keyword(string kw) => Out(kw.ToUpperInvariant());

    protected void KeywordSpaceBefore(string kw)
    {
        Space();
        Keyword(kw);
    }

    protected void KeywordSpaceBoth(string kw)
    {
        Space();
        KeywordSpace(kw);
    }

    protected void NewLineKeyword(string text)
    {
        NewLine();
        Keyword(text);
    }

    /// <summary>
    /// Pairs a statement with its source text range.
    /// </summary>
    public struct StatementRange
    {
        internal IStatement Statement;

        internal TextRange Range;

        public StatementRange(IStatement statement, TextRange textRange)
        {
            Statement = statement;
            Range = textRange;
        }
    }
}
