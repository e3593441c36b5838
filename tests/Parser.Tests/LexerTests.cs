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

    // A block comment ends at its closing mark, an exponent keeps its sign, a bracket ends a
    // number, a number written with a dot is real and $PARTITION is one token.
    [Theory]
    [InlineData("tsql", "SELECT /* c */ 1;", "Select IntegerLiteral Semicolon")]
    [InlineData("tsql", "3.14 $PARTITION", "RealLiteral DollarPartition")]
    [InlineData("db2", "a[1] 1.5E-3 .5e2", "Identifier OpenBrace IntegerLiteral CloseBrace RealLiteral RealLiteral")]
    [InlineData("teradata", "1.5E-3 .5", "RealLiteral RealLiteral")]
    [InlineData("teradata", "select /* a\n b */ 1 /* c */;", "Select IntegerLiteral Semicolon")]
    public void Lexers_end_block_comments_and_read_whole_numbers(string dialect, string sql, string expected)
    {
        Parser.Base.BaseLexer lexer = dialect switch
        {
            "tsql" => new TSqlLexer2(sql, false),
            "db2" => new Db2Lexer(sql, false),
            _ => new TeradataLexer(sql, false),
        };

        var names = lexer.Tokens.Select(t => dialect switch
        {
            "tsql" => ((Parser.TSQL.Base.TokenId)t.Id).ToString(),
            "db2" => ((Parser.Db2.TokenId)t.Id).ToString(),
            _ => ((Parser.Teradata.TokenId)t.Id).ToString(),
        });

        Assert.Equal(expected, string.Join(" ", names));
    }
}
