using System.Linq;
using Xunit;

namespace Parser.Tests;

public class LexerTests
{
    // The Teradata keyword table is built from the TokenId names, so keywords lex as their own
    // tokens whatever their case, while other words stay identifiers.
    [Fact]
    public void TeradataLexer_gives_keyword_punctuation_and_literal_tokens()
    {
        var lexer = new TeradataLexer("select Col1, 42 FROM db1.t1;", false);

        var ids = lexer.Tokens.Select(t => (Parser.Teradata.TokenId)t.Id).ToArray();

        Assert.Equal(
            new[]
            {
                Parser.Teradata.TokenId.Select, Parser.Teradata.TokenId.Identifier, Parser.Teradata.TokenId.Comma,
                Parser.Teradata.TokenId.IntegerLiteral, Parser.Teradata.TokenId.From, Parser.Teradata.TokenId.Identifier,
                Parser.Teradata.TokenId.Dot, Parser.Teradata.TokenId.Identifier, Parser.Teradata.TokenId.Semicolon,
            },
            ids);
        Assert.Equal("Col1", lexer.GetText(lexer.Tokens[1]));
    }

    [Fact]
    public void Db2Lexer_gives_operator_literal_and_quoted_identifier_tokens()
    {
        var lexer = new Db2Lexer("\"My Col\" >= 1.5 || 'x'", false);

        var ids = lexer.Tokens.Select(t => (Parser.Db2.TokenId)t.Id).ToArray();

        Assert.Equal(
            new[]
            {
                Parser.Db2.TokenId.QuotedIdentifier, Parser.Db2.TokenId.GreaterThanOrEqual, Parser.Db2.TokenId.RealLiteral,
                Parser.Db2.TokenId.Concatenation, Parser.Db2.TokenId.StringLiteral,
            },
            ids);
    }

    // The SQL Server, Synapse and Fabric Warehouse lexers take their keywords from the table built
    // from the T-SQL TokenId names; a GO at the start of a line is the batch separator.
    [Fact]
    public void SqlServer_lexer_gives_keyword_identifier_and_batch_separator_tokens()
    {
        var lexer = new TSqlLexer2("select a, [b c] FROM dbo.t1 WHERE x = N'y' -- note\nGO", false);

        var ids = lexer.Tokens.Select(t => (Parser.TSQL.Base.TokenId)t.Id).ToArray();

        Assert.Equal(
            new[]
            {
                Parser.TSQL.Base.TokenId.Select, Parser.TSQL.Base.TokenId.Identifier, Parser.TSQL.Base.TokenId.Comma,
                Parser.TSQL.Base.TokenId.BracketedIdentifier, Parser.TSQL.Base.TokenId.From, Parser.TSQL.Base.TokenId.Identifier,
                Parser.TSQL.Base.TokenId.Dot, Parser.TSQL.Base.TokenId.Identifier, Parser.TSQL.Base.TokenId.Where,
                Parser.TSQL.Base.TokenId.Identifier, Parser.TSQL.Base.TokenId.Equality, Parser.TSQL.Base.TokenId.StringLiteral,
                Parser.TSQL.Base.TokenId.Go,
            },
            ids);
        Assert.Equal("[b c]", lexer.GetText(lexer.Tokens[3]));
    }

    // after issue 38: a fraction and the dollar-prefixed partition word keep their own tokens
    [Fact]
    public void TSql_lexer_gives_a_real_literal_and_the_dollar_partition_token()
    {
        var lexer = new TSqlLexer2("3.14 $PARTITION", false);

        Assert.Equal([Parser.TSQL.Base.TokenId.RealLiteral, Parser.TSQL.Base.TokenId.DollarPartition],
            lexer.Tokens.Select(t => (Parser.TSQL.Base.TokenId)t.Id));
    }

    // after issue 38: a block comment ends at its closing mark, not at the line's end
    [Fact]
    public void TeradataLexer_reads_a_block_comment_to_its_end()
    {
        var lexer = new TeradataLexer("select /* a\n b */ 1 /* c */;", false);

        Assert.Equal([Parser.Teradata.TokenId.Select, Parser.Teradata.TokenId.IntegerLiteral, Parser.Teradata.TokenId.Semicolon],
            lexer.Tokens.Select(t => (Parser.Teradata.TokenId)t.Id));
    }
}
