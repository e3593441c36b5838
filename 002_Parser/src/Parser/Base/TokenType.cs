/*
 * The broad kind of a token, as each lexer's GetTokenType sorts its token ids.
 */
namespace Parser.Base;

public enum TokenType
{
    Unknown,
    Unclassified,
    Whitespace,
    Comment,
    Identifier,
    Keyword,
    ReservedKeyword,
    DataType,
    Literal,
    Operator,
    Delimiter,
    Semicolon,
    Comma,
    Dot,
    OpenParen,
    CloseParen,
}
