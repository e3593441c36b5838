using System.Linq;
using Meta.Partitioning.Descriptors;
using Parser.Base;
using Xunit;

namespace Parser.Tests;

// The Synapse dialect: SynapseLexer + TSqlClauseParser (issue 7).
public class SynapseTests
{
    [Fact]
    public void ParseScript_gives_a_create_table_statement()
    {
        var unit = Parser.TSQL.Synapse.Api.ParseScript("CREATE TABLE dbo.t1 (id INT NOT NULL, name VARCHAR(20) NULL)");

        Assert.Empty(unit.SyntaxErrors);
        Assert.IsType<CreateTableStatement6>(Assert.Single(unit.Statements));
    }

    [Fact]
    public void ParseScript_of_a_malformed_script_gives_the_parser_error()
    {
        Assert.Throws<TranspilationException>(() => Parser.TSQL.Synapse.Api.ParseScript("SELECT"));
    }

    [Fact]
    public void AnalyzePartitions_reads_a_range_partition_on_an_integer_column()
    {
        var partitioning = Parser.TSQL.Synapse.Analyzer.Partitions.AnalyzePartitions(
            "CREATE TABLE dbo.s (id INT NOT NULL, amount DECIMAL(10,2)) "
            + "WITH (DISTRIBUTION = HASH(id), PARTITION (id RANGE RIGHT FOR VALUES (100, 200)))");

        var integral = Assert.IsType<ExplicitIntegralPartitioning>(partitioning);
        Assert.True(integral.IsRight);
    }
}
