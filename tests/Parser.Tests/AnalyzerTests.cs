using System.Linq;
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.SqlServer.Analyzer;
using Xunit;

namespace Parser.Tests;

// Limitation analysis of SQL Server scripts and the T-SQL assessment extractor (issue 8). Most
// messages are hidden words: the analyzers give their placeholders, which StringResolver makes.
public class AnalyzerTests
{
    [Fact]
    public void FabricWarehouse_limitations_of_a_sql_server_script_name_temp_tables_xml_tables_and_triggers()
    {
        var limitations = FabricWarehouseAnalyzer.DetectLimitations(
            "CREATE TABLE #orders (id INT);\n"
            + "CREATE TABLE dbo.orders_xml (id INT);\n"
            + "CREATE TABLE #lines (id INT);\n"
            + "CREATE TRIGGER dbo.trg ON dbo.t AFTER INSERT AS BEGIN SELECT 1; END;");

        // The shared warehouse analyzer's findings (here the trigger) come first, then the SQL Server
        // rules' per statement; the second temp table adds nothing.
        Assert.Equal([
            StringResolver.GetString(-322551103),
            FabricWarehouseAnalyzerRuleStrings.TemporaryTableNotSupported,
            FabricWarehouseAnalyzerRuleStrings.XmlSqlVariantTableNameNotSupported
        ], limitations);
    }

    [Fact]
    public void Postgres_limitations_report_for_xml_once_and_a_script_that_does_not_parse()
    {
        Assert.Equal([StringResolver.GetString(-322570751)],
            PostgresLimitationsAnalyzer.DetectLimitations("SELECT * FROM dbo.t FOR XML AUTO;\nSELECT id FROM dbo.u FOR XML PATH;"));
        Assert.Empty(PostgresLimitationsAnalyzer.DetectLimitations("SELECT id FROM dbo.t;"));
        Assert.Equal([StringResolver.GetString(-322573418)], PostgresLimitationsAnalyzer.DetectLimitations("SELECT FROM WHERE ("));
    }

    [Fact]
    public void Synapse_incompatibilities_of_a_procedure_and_a_schema_bound_view()
    {
        var findings = SynapseAnalyzer.DetectIncompatibilities(
            "CREATE PROCEDURE dbo.p @a XML, @b INT = 5 AS BEGIN SELECT 1 OPTION (MAXRECURSION 10); END;\n"
            + "CREATE VIEW dbo.v WITH SCHEMABINDING AS SELECT a FROM dbo.t;");

        var parameter = StringResolver.GetString(-322573166);
        Assert.Equal(4, findings.Length);
        // @a: unsupported type XML (its type name is a hidden word); @b: a default value.
        Assert.StartsWith(parameter + "@a" + StringResolver.GetString(-322573149), findings[0]);
        Assert.Equal(parameter + "@b" + StringResolver.GetString(-322573101), findings[1]);
        Assert.Equal("ERROR: QueryHint MAXRECURSION is not supported in Synapse", findings[2]);
        Assert.Equal("ERROR: View schema binding is not supported", findings[3]);

        Assert.Equal(["PARSE ERROR"], SynapseAnalyzer.DetectIncompatibilities("CREATE VIEW AS"));
    }

    [Fact]
    public void FabricWarehouse_limitations_of_a_synapse_script_name_local_temp_tables()
    {
        var limitations = Parser.TSQL.Synapse.Analyzer.FabricWarehouseAnalyzer.DetectLimitations(
            "CREATE TABLE #orders (id INT);\n"
            + "CREATE TABLE dbo.orders (id INT);\n"
            + "CREATE TABLE #lines (id INT);");

        Assert.Equal([StringResolver.GetString(-322485582)], limitations);
    }

    [Fact]
    public void Assessment_of_a_sql_server_script_gives_high_cost_statements_grants_and_sequence_settings()
    {
        var unit = Parser.TSQL.SqlServer.Api.ParseScript(
            "DECLARE c CURSOR FOR SELECT 1;\n"
            + "GOTO done;\n"
            + "GRANT SELECT, INSERT ON dbo.t TO u1, u2;\n"
            + "CREATE SEQUENCE dbo.s START WITH 5 INCREMENT BY 2 MINVALUE 1 MAXVALUE 100 CACHE 10 CYCLE;");

        var result = new CombinedAssessmentHarvester(SqlServerAssessmentExtractor.Instance).Collect(unit, false);

        Assert.Equal([HighCostKind.Cursor, HighCostKind.GotoStatement], result.HighCost.Select(h => h.Kind));
        // Permissions outer, principals inner.
        Assert.Equal([("Select", "u1"), ("Select", "u2"), ("Insert", "u1"), ("Insert", "u2")],
            result.Grants.Select(g => (g.Privilege, g.GranteeName)));
        Assert.All(result.Grants, g => Assert.Equal("dbo.t", g.ObjectName));
        var sequence = Assert.Single(result.Sequences);
        Assert.Equal(("dbo", "s", 5L, 2L, 1L, 100L, 10L, true),
            (sequence.Schema, sequence.Name, sequence.StartWith, sequence.IncrementBy, sequence.MinValue, sequence.MaxValue, sequence.CacheSize, sequence.Cycle));
    }
}
