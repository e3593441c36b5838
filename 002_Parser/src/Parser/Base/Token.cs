/*
 * One token of a lexed script: the lexer's token id and the source range it covers. NullValue
 * (id 0, each dialect's LexicalStart sentinel that no lexer yields, and an empty range) stands for
 * "no token", before the first and past the last one; as id 0 it indexes the parsers' token tables.
 */
namespace Parser.Base;

public readonly struct Token
{
    public readonly short Id;
    private readonly TextRange _textRange;

    public Token(short id, int startOffset, int endOffset)
    {
        this.Id = id;
        this._textRange = new TextRange(startOffset, endOffset);
    }

    public static Token NullValue { get; } = new(0, 0, 0);

    public TextRange TextRange => this._textRange;

    public int StartOffset => this._textRange.Offset;

    public int EndOffset => this._textRange.EndOffset;

    public int Length => this._textRange.Length;

    /// <summary>
    /// False for the null token.
    /// </summary>
    public bool IsValid => this.Id != NullValue.Id;

    public string Text(BaseLexer lex) => lex.GetText(this._textRange);

    public override string ToString() => $"{this.Id} {this._textRange}";
}
