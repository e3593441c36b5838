using System.Linq;
using Meta.Partitioning.Descriptors;
using Parser.Base;
using Parser.TSQL.Base;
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

    [Fact]
    public void ParseScript_gives_a_select_with_a_join_and_an_insert_with_a_column_list()
    {
        var unit = Parser.TSQL.Synapse.Api.ParseScript(
            "SELECT a.id, COUNT(*) FROM dbo.t1 a INNER JOIN t2 b ON a.id = b.id;\n"
            + "INSERT INTO dbo.t1 (id, name) VALUES (1, 'x')");

        Assert.Equal(2, unit.Statements.Count);
        var select = Assert.IsType<SelectStatement>(unit.Statements[0]);
        var query = select.SelectClause.Body.Query;
        var items = query.SelectClause.Nodes.Cast<AssignmentNode2>().Select(n => n.Value).ToList();
        var column = Assert.IsType<FullyQualifiedNameNode>(items[0]);
        Assert.Equal(("a", "id"), (column.SchemaIdentifier.Name, column.ObjectIdentifier.Name));
        var count = Assert.IsType<QueryOptionsNode>(items[1]);
        Assert.Equal("COUNT", count.Name.ObjectIdentifier.Name);
        Assert.IsType<SimpleNode>(Assert.Single(count.Options).Operand);

        var join = Assert.Single(query.GroupByClause.TableSources).JoinedTable;
        Assert.Equal(TableJoinType.InnerJoin, join.Modifier.GetJoinType());
        var left = Assert.IsType<NamedObjectReference>(join.Left.TableReference);
        var right = Assert.IsType<NamedObjectReference>(join.Right.TableReference);
        Assert.Equal(("dbo", "t1", "a"), (left.Name.SchemaIdentifier.Name, left.Name.ObjectIdentifier.Name, left.Alias.Name));
        Assert.Equal(("t2", "b"), (right.Name.ObjectIdentifier.Name, right.Alias.Name));
        var on = Assert.IsType<BinaryExpression2>(join.Target);
        Assert.Equal(OperatorType.Equality, on.GetOperatorType());
        Assert.Equal("b", Assert.IsType<FullyQualifiedNameNode>(on.Right).SchemaIdentifier.Name);

        var insert = Assert.IsType<InsertStatement>(unit.Statements[1]);
        Assert.Equal("t1", insert.TableName.ObjectIdentifier.Name);
        Assert.Equal(["id", "name"], insert.Columns.Select(c => c.ObjectIdentifier.Name));
        Assert.Equal(2, Assert.Single(insert.Values).Entries.Count);
    }

    [Fact]
    public void StringOutput_prints_the_tree_not_the_source_text()
    {
        // The printer's keywords and punctuation are hidden strings (placeholders here), so the
        // printed text does not parse again; it is the same for two spellings of one tree.
        static string Print(string sql) => Parser.TSQL.Synapse.StringOutput.ScriptStatements(
            Parser.TSQL.Synapse.Api.ParseScript(sql).Statements.Cast<Parser.Base.Interfaces.Ast.IStatement>());

        var printed = Print("SELECT a.id, COUNT(*) FROM t1 a INNER JOIN t2 b ON a.id = b.id");

        Assert.Equal(printed, Print("select   a.id,COUNT( * )\nfrom t1 a inner join t2 b on a.id=b.id"));
        Assert.NotEqual(printed, Print("SELECT a.id, COUNT(*) FROM t1 a INNER JOIN t3 b ON a.id = b.id"));
        var names = new[] { "id", "COUNT", "t1", "t2", "b" }.Select(n => printed.IndexOf(n, System.StringComparison.Ordinal)).ToList();
        Assert.DoesNotContain(-1, names);
        Assert.Equal(names.OrderBy(i => i), names);
    }
}
