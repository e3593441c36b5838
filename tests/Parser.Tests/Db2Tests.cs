using Parser.Base;
using Xunit;

namespace Parser.Tests;

// Db2 keywords are hidden words (TokenKeywords), so every word of a Db2 script lexes as an
// identifier and no statement parses: only the error path of the jobs can be tried here.
public class Db2Tests
{
    [Fact]
    public void ParseScript_of_a_malformed_script_throws_the_parsers_error()
    {
        const string sql = "(id INTEGER";

        var error = Assert.Throws<TranspilationException>(() => Parser.Db2.Api.ParseScript(sql));

        Assert.Contains(sql, error.Message);
        var result = Parser.Db2.Api.ParseScript(sql, out _, out var unit);
        Assert.True(result.Failed);
        Assert.Empty(unit.Statements);
    }
}
