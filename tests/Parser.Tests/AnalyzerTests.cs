/*
 * Checks T-SQL analyzers, assessment extraction, test-run contexts and Fabric Warehouse
 * refactoring across the SQL Server, Sybase, Synapse and Fabric Warehouse dialects. Each test
 * feeds a script as a string and compares the result. Expected texts come mostly from
 * StringResolver.GetString keys or named rule strings, so assertions build the expected output
 * from those same sources. Limitation tests fix the order and de-duplication of findings, and
 * refactoring tests check where rewritten pieces land in the output. Test-run context tests parse
 * and bind a script first, then read the parameters of its procedure.
 */
using System.Linq;
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.SqlServer.Analyzer;
using Xunit;

namespace Parser.Tests;

// Limitation analysis of SQL Server scripts and the T-SQL assessment extractor. Most
// messages are hidden words: the analyzers give their placeholders, which StringResolver makes.
public class AnalyzerTests
{
    [Fact]
    public void FabricWarehouse_limitations_of_a_sql_server_script_name_temp_tables_xml_tables_and_triggers()
    {
        // The script holds two temp tables, one table whose name contains xml, and one trigger.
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
        // The two FOR XML queries, AUTO and PATH, give one message between them, not one each.
        Assert.Equal([StringResolver.GetString(-322570751)],
            PostgresLimitationsAnalyzer.DetectLimitations("SELECT * FROM dbo.t FOR XML AUTO;\nSELECT id FROM dbo.u FOR XML PATH;"));
        // A plain select with no limited feature gives an empty list.
        Assert.Empty(PostgresLimitationsAnalyzer.DetectLimitations("SELECT id FROM dbo.t;"));
        // A script that does not parse gives a single message of its own instead of an exception.
        Assert.Equal([StringResolver.GetString(-322573418)], PostgresLimitationsAnalyzer.DetectLimitations("SELECT FROM WHERE ("));
    }

    [Fact]
    public void Synapse_incompatibilities_of_a_procedure_and_a_schema_bound_view()
    {
        var findings = SynapseAnalyzer.DetectIncompatibilities(
            "CREATE PROCEDURE dbo.p @a XML, @b INT = 5 AS BEGIN SELECT 1 OPTION (MAXRECURSION 10); END;\n"
            + "CREATE VIEW dbo.v WITH SCHEMABINDING AS SELECT a FROM dbo.t;");

        var parameter = StringResolver.GetString(-322573166);
        // Four findings are expected: one for each of the two parameters, one for the query hint,
        // and one for the schema binding.
        Assert.Equal(4, findings.Length);
        // @a: unsupported type XML (its type name is a hidden word); @b: a default value.
        Assert.StartsWith(parameter + "@a" + StringResolver.GetString(-322573149), findings[0]);
        Assert.Equal(parameter + "@b" + StringResolver.GetString(-322573101), findings[1]);
        Assert.Equal("ERROR: QueryHint MAXRECURSION is not supported in Synapse", findings[2]);
        Assert.Equal("ERROR: View schema binding is not supported", findings[3]);

        // Synapse reports an unparsable script as the single entry PARSE ERROR.
        Assert.Equal(["PARSE ERROR"], SynapseAnalyzer.DetectIncompatibilities("CREATE VIEW AS"));
    }

    [Fact]
    public void FabricWarehouse_limitations_of_a_synapse_script_name_local_temp_tables()
    {
        var limitations = Parser.TSQL.Synapse.Analyzer.FabricWarehouseAnalyzer.DetectLimitations(
            "CREATE TABLE #orders (id INT);\n"
            + "CREATE TABLE dbo.orders (id INT);\n"
            + "CREATE TABLE #lines (id INT);");

        // The two local temp tables give one finding, and the permanent dbo.orders adds none.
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

        // The harvester wraps the SQL Server extractor and collects over the whole parsed unit,
        // with false as the second argument.
        var result = new CombinedAssessmentHarvester(SqlServerAssessmentExtractor.Instance).Collect(unit, false);

        // The high-cost kinds follow the script order: the cursor declaration first, then the
        // GOTO.
        Assert.Equal([HighCostKind.Cursor, HighCostKind.GotoStatement], result.HighCost.Select(h => h.Kind));
        // Permissions outer, principals inner.
        Assert.Equal([("Select", "u1"), ("Select", "u2"), ("Insert", "u1"), ("Insert", "u2")],
            result.Grants.Select(g => (g.Privilege, g.GranteeName)));
        // Every one of the four grants keeps the full object name dbo.t, schema included.
        Assert.All(result.Grants, g => Assert.Equal("dbo.t", g.ObjectName));
        var sequence = Assert.Single(result.Sequences);
        // Each clause maps to a field: START WITH 5, INCREMENT BY 2, MINVALUE 1, MAXVALUE 100,
        // CACHE 10, and CYCLE as true.
        Assert.Equal(("dbo", "s", 5L, 2L, 1L, 100L, 10L, true),
            (sequence.Schema, sequence.Name, sequence.StartWith, sequence.IncrementBy, sequence.MinValue, sequence.MaxValue, sequence.CacheSize, sequence.Cycle));
    }

    // The Sybase analyzers and the Sybase-to-warehouse refactoring.
    [Fact]
    public void FabricWarehouse_limitations_of_a_sybase_script_name_temp_tables_after_the_shared_findings()
    {
        // GO separates the Sybase batches: two temp tables, a permanent table and a FOR XML query.
        var limitations = Parser.TSQL.Sybase.Analyzer.FabricWarehouseAnalyzer.DetectLimitations(
            "CREATE TABLE #orders (id INT)\nGO\nCREATE TABLE dbo.orders (id INT)\nGO\nCREATE TABLE #lines (id INT)\nGO\n"
            + "SELECT * FROM dbo.orders FOR XML AUTO");

        // The shared analyzer's FOR XML finding first, then the temp table once.
        Assert.Equal([StringResolver.GetString(-322551127), StringResolver.GetString(-322485582)], limitations);
    }

    [Fact]
    public void Postgres_limitations_of_a_sybase_script_name_for_xml_trigger_switches_and_output_into_once_each()
    {
        // Three distinct findings are expected in the order their statements appear: FOR XML, the
        // trigger switch, then OUTPUT INTO. The second FOR XML adds nothing.
        Assert.Equal(
            [StringResolver.GetString(-322570751), StringResolver.GetString(-322573384), StringResolver.GetString(-322574054)],
            Parser.TSQL.Sybase.Analyzer.PostgresLimitationsAnalyzer.DetectLimitations(
                "SELECT * FROM dbo.t FOR XML AUTO\nGO\nDISABLE TRIGGER trg ON dbo.t\nGO\n"
                + "DELETE FROM dbo.t OUTPUT deleted.id INTO @x WHERE id = 1\nGO\nSELECT id FROM dbo.u FOR XML PATH"));
        // As with SQL Server, a script that does not parse gives one message.
        Assert.Equal([StringResolver.GetString(-322573418)],
            Parser.TSQL.Sybase.Analyzer.PostgresLimitationsAnalyzer.DetectLimitations("SELECT FROM WHERE ("));
    }

    [Fact]
    public void RefactorToFabricWarehouse_of_a_sybase_procedure_caps_its_row_counts()
    {
        var ddl = Parser.TSQL.Sybase.Transformation.RefactorToFabricWarehouse.Transform(
            "CREATE PROCEDURE dbo.p AS BEGIN SET ROWCOUNT 5 SELECT TOP 10 id FROM dbo.t SELECT id FROM dbo.t END");

        // SET ROWCOUNT 5 is commented out; TOP 10 becomes TOP 5 (10 kept in a comment); the SELECT with no
        // TOP gets TOP (5) after SELECT. The comment marks and the inserted TOP are hidden words.
        string open = StringResolver.GetString(-322465259), close = StringResolver.GetString(-322465220);
        // In the expected output, SET ROWCOUNT 5 is wrapped in the open and close marks. TOP 10
        // becomes TOP 5, with 10 inside a comment. The second SELECT gains the resolved TOP text
        // and (5).
        Assert.Equal("CREATE PROCEDURE dbo.p AS BEGIN " + open + "SET ROWCOUNT 5" + close
            + " SELECT TOP 5" + StringResolver.GetString(-322465230) + "10" + close + " id FROM dbo.t"
            + " SELECT" + StringResolver.GetString(-322571593) + "(5) id FROM dbo.t END", ddl);
    }

    // a key added by ALTER TABLE follows its own table's DDL only
    [Theory]
    [InlineData("Sybase")]
    [InlineData("Fabric")]
    public void RefactorToFabricWarehouse_appends_a_key_added_by_alter_table_to_its_own_table_only(string dialect)
    {
        // The key pk1 is added to dbo.a, but only after the CREATE TABLE of dbo.b.
        const string sql = "CREATE TABLE dbo.a (id INT NOT NULL);\nCREATE TABLE dbo.b (id INT NOT NULL);\nALTER TABLE dbo.a ADD CONSTRAINT pk1 PRIMARY KEY (id);";
        // Both the Sybase and the Fabric Warehouse transforms must place the key the same way.
        var ddl = dialect == "Sybase" ? Parser.TSQL.Sybase.Transformation.RefactorToFabricWarehouse.Transform(sql)
            : Parser.TSQL.FabricWarehouse.Transformation.RefactorToFabricWarehouse.Transform(sql);

        // Splitting on pk1 gives one more piece than there are occurrences, so this requires
        // exactly one.
        Assert.Equal(1, ddl.Split("pk1").Length - 1);
        // The one occurrence must be found and must come before dbo.b's CREATE TABLE, which places
        // it in dbo.a's DDL.
        Assert.InRange(ddl.IndexOf("pk1"), 0, ddl.IndexOf("CREATE TABLE dbo.b"));
    }

    // a DECIMAL with no precision keeps the default precision 18 in the type put before it
    [Fact]
    public void RefactorToFabricWarehouse_of_a_sybase_table_gives_a_bare_decimal_its_default_precision()
    {
        // amount is declared as DECIMAL with no precision or scale.
        var ddl = Parser.TSQL.Sybase.Transformation.RefactorToFabricWarehouse.Transform("CREATE TABLE dbo.t (id INT NOT NULL, amount DECIMAL)");

        // Only the text before the first DECIMAL is searched, which is where the precision 18 is
        // expected.
        Assert.Contains("18", ddl[..ddl.IndexOf("DECIMAL")]);
    }

    [Fact]
    public void RefactorToFabricWarehouse_of_a_sybase_insert_adds_the_identity_column_of_a_table_in_the_script()
    {
        var ddl = Parser.TSQL.Sybase.Transformation.RefactorToFabricWarehouse.Transform(
            "CREATE PROCEDURE dbo.p AS BEGIN CREATE TABLE dbo.w (id INT IDENTITY(10, 5), name VARCHAR(10)) "
            + "INSERT INTO dbo.w (name) VALUES ('a') END");

        // The identity column goes into the column list before name, and its value (the seed variable
        // plus the increment 5) before 'a'; the seed query comes before the insert.
        var seed = StringResolver.GetString(-322571459);
        // Everything after this position is the rewritten insert.
        var insert = ddl.IndexOf("INSERT INTO dbo.w (");
        // The seed text must appear, and it must appear before the insert.
        Assert.InRange(ddl.IndexOf(seed), 0, insert);
        var values = ddl[insert..];
        // The identity column id, with its surrounding resolved text, comes before name in the
        // column list, and the value list opens with the seed.
        Assert.StartsWith("INSERT INTO dbo.w (" + StringResolver.GetString(-322562363) + "id" + StringResolver.GetString(-322562307)
            + StringResolver.GetString(-322571478) + "name) VALUES (" + seed, values);
        // The increment 5 closes the identity value, then the original value 'a' follows.
        Assert.EndsWith("5" + StringResolver.GetString(-322571478) + "'a') END", values);
    }

    [Fact]
    public void RefactorToFabricWarehouse_of_a_sybase_cursor_under_while_wraps_its_table_in_a_block()
    {
        // WHILE takes the DECLARE CURSOR as its single statement body.
        var ddl = Parser.TSQL.Sybase.Transformation.RefactorToFabricWarehouse.Transform(
            "CREATE PROCEDURE dbo.p @id INT AS BEGIN WHILE @id > 0 DECLARE c1 CURSOR FOR SELECT id FROM dbo.t "
            + "OPEN c1 FETCH c1 INTO @id CLOSE c1 DEALLOCATE c1 END");

        // The cursor's declaration becomes declarations, a table and its fill; under WHILE they stay one
        // statement in a BEGIN ... END block (hidden keywords), at block level they don't.
        var declare = StringResolver.GetString(-322479769);
        // Under WHILE, the output opens the resolved block start, then a newline and a tab, then
        // the declarations.
        Assert.StartsWith("CREATE PROCEDURE dbo.p @id INT AS BEGIN WHILE @id > 0 " + StringResolver.GetString(-322466479)
            + System.Environment.NewLine + "\t" + declare, ddl);
        // The resolved block end must also appear somewhere in the output.
        Assert.Contains(StringResolver.GetString(-322466437), ddl);
        // At block level no wrapper is added, and the declarations follow BEGIN directly.
        Assert.StartsWith("CREATE PROCEDURE dbo.p @id INT AS BEGIN " + declare, Parser.TSQL.Sybase.Transformation.RefactorToFabricWarehouse.Transform(
            "CREATE PROCEDURE dbo.p @id INT AS BEGIN DECLARE c1 CURSOR FOR SELECT id FROM dbo.t OPEN c1 FETCH c1 INTO @id CLOSE c1 DEALLOCATE c1 END"));
    }

    [Fact]
    public void GetTestRunContext_of_a_bound_sql_server_procedure_gives_its_parameters_references_and_values()
    {
        var unit = Parser.TSQL.SqlServer.Api.ParseScript(
            "CREATE TABLE dbo.orders (id INT NOT NULL, amount DECIMAL(10, 2), status VARCHAR(10), lo INT, hi INT);\n"
            + "CREATE PROCEDURE dbo.p @id INT, @amount DECIMAL(10, 2), @status VARCHAR(10), @n INT AS BEGIN\n"
            + "SELECT o.amount FROM dbo.orders o WHERE o.id = @id AND @n BETWEEN o.lo AND o.hi;\n"
            + "SELECT CASE @amount WHEN 1 THEN 'x' WHEN 2 THEN 'z' END, CASE WHEN @status = 'A' THEN 1 WHEN @status = 'B' THEN 2 END;\n"
            + "END;");
        // Bind returns true for this script, and the context below is taken from the bound tree.
        Assert.True(new Parser.TSQL.SqlServer.Binding.SqlServerBinder().Bind(unit));

        // Statements[1] is the procedure, the second statement of the script.
        var context = Parser.TSQL.SqlServer.Api.GetTestRunContext((Parser.TSQL.Base.Ast.Statement)unit.Statements[1]);

        var parameters = context.Parameters;
        Assert.Equal(["@id", "@amount", "@status", "@n"], parameters.Select(p => p.Name));
        // INT maps to I4, and VARCHAR(10) comes back as NVARCHAR.
        Assert.Equal([Meta.ColumnType.I4, Meta.ColumnType.DECIMAL, Meta.ColumnType.NVARCHAR, Meta.ColumnType.I4], parameters.Select(p => p.Type));
        Assert.Equal((10, 2), (parameters[1].Precision, parameters[1].Scale));
        // @id meets a column of dbo.orders; @n lies between two; @amount and @status take the CASE values.
        Assert.Equal(("id", "dbo.orders"), (parameters[0].RefColumnName?.ToString(), parameters[0].RefTableName?.ToString()));
        // @n BETWEEN o.lo AND o.hi gives Between, with both bounds kept as written with the alias.
        Assert.Equal((ParameterOperatorType.Between, "o.lo", "o.hi"),
            (parameters[3].OperatorType, parameters[3].StartColumn?.ToString(), parameters[3].EndColumn?.ToString()));
        // CASE @amount WHEN 1 WHEN 2 gives 1 and 2. The searched CASE on @status gives the
        // literals with their quotes.
        Assert.Equal(["1", "2"], parameters[1].AllowedValues);
        Assert.Equal(["'A'", "'B'"], parameters[2].AllowedValues);
    }

    [Fact]
    public void GetTestRunContext_of_bound_sybase_synapse_and_warehouse_procedures_finds_the_columns_their_parameters_meet()
    {
        const string table = "CREATE TABLE dbo.orders (id INT NOT NULL, lo INT, hi INT)";
        const string proc = "CREATE PROCEDURE dbo.p @id INT, @n INT AS BEGIN SELECT o.id FROM dbo.orders o WHERE o.id = @id AND @n BETWEEN o.lo AND o.hi";
        // Sybase separates batches with GO and ends the procedure with END and no semicolon, while
        // Synapse and Warehouse use semicolons.
        var sybase = Parser.TSQL.Sybase.Api.ParseScript(table + "\nGO\n" + proc + " END");
        new Parser.TSQL.Sybase.Binding.SybaseBinder().Bind(sybase);
        var synapse = Parser.TSQL.Synapse.Api.ParseScript(table + ";\n" + proc + "; END;");
        new Parser.TSQL.Synapse.Binding.SynapseBinder().Bind(synapse);
        var warehouse = Parser.TSQL.FabricWarehouse.Api.ParseScript(table + ";\n" + proc + "; END;");
        new Parser.TSQL.FabricWarehouse.Binding.FabricWarehouseBinder().Bind(warehouse);

        // The contexts of all three dialects must give the same parameter tuples.
        foreach (var context in new[] {
                     Parser.TSQL.Sybase.Api.GetTestRunContext((Parser.TSQL.Base.Ast.Statement)sybase.Statements.Last()),
                     Parser.TSQL.Synapse.Api.GetTestRunContext((Parser.TSQL.Base.Ast.Statement)synapse.Statements.Last()),
                     Parser.TSQL.FabricWarehouse.Api.GetTestRunContext((Parser.TSQL.Base.Ast.Statement)warehouse.Statements.Last()) })
        {
            // @id has a reference column but no bounds, while @n refers to lo, the start of its
            // BETWEEN, with both alias columns.
            Assert.Equal([("@id", "id", "dbo.orders", null, null), ("@n", "lo", "dbo.orders", "o.lo", "o.hi")],
                context.Parameters.Select(p => (p.Name, p.RefColumnName?.ToString(), p.RefTableName?.ToString(), p.StartColumn?.ToString(), p.EndColumn?.ToString())));
        }
    }

    [Fact]
    public void RefactorToFabricWarehouse_with_the_sybase_binder_keeps_table_aliases_as_written()
    {
        // The second query uses t, the name dbo.t declares for itself, rather than an alias.
        const string queries = "SELECT o.id FROM dbo.t o WHERE o.z = 1\nGO\nSELECT t.id FROM dbo.t";

        // The alias o, and t that dbo.t declares for itself, are table aliases: no column they qualify is requalified.
        Assert.EndsWith("GO\n" + queries, Parser.TSQL.Sybase.Transformation.RefactorToFabricWarehouse.Transform(
            "CREATE TABLE dbo.t (id INT, z INT)\nGO\n" + queries, new Parser.Base.Models.TransformationOptions(new Parser.TSQL.Sybase.Binding.SybaseBinder())));
    }
}
