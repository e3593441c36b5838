/*
 * Tests the Teradata parser. ParseScript returns a unit whose statements and SyntaxErrors are
 * checked; a bad statement is reported there, and the good statements are kept rather than an
 * exception being thrown. ReEmit parses and prints back normalized Teradata text, and several
 * tests require it to return already-normalized input unchanged. AnalyzePartitions reads RANGE_N
 * clauses into partition descriptors, and an assessment harvester collects grants. The
 * SqlServerText helper at the end sends each statement through AsOmniStatement and SQL Server's
 * FromOmni and printer. The Omni tests compare that output with SQL Server's own parse and print
 * of equivalent text, or check the order of known names in it.
 */
using System;
using System.Linq;
using System.Text.RegularExpressions;
using Meta.Partitioning.Descriptors;
using Xunit;

namespace Parser.Tests;

public class TeradataTests
{
    [Fact]
    public void ParseScript_gives_a_statement_per_query_insert_and_delete()
    {
        const string sql = "SELECT t.a, COUNT(*) FROM db1.t1 AS t INNER JOIN db1.t2 u ON t.id = u.id WHERE t.a > 1 GROUP BY t.a;\n"
                         + "INSERT INTO db1.t1 (id, name) VALUES (1, 'x');\n"
                         + "DELETE FROM db1.t1 WHERE id = 2;";

        // A Teradata parse reports errors in SyntaxErrors rather than throwing, so the assertion
        // below is what catches a failed parse.
        var unit = Parser.Teradata.Api.ParseScript(sql);

        Assert.Empty(unit.SyntaxErrors);
        // One node type per statement, in script order: query, insert, delete.
        Assert.Equal(
            new[] { typeof(SubquerySelectStatement), typeof(TeradataInsertStatement), typeof(DeleteStatement3) },
            unit.Statements.Select(s => s.GetType()).ToArray());
    }

    [Fact]
    public void ReEmit_prints_the_parsed_statements_back()
    {
        // Lower-case input using Teradata shorthands (sel, a bare join, MULTISET, UNIQUE PRIMARY
        // INDEX), with statements not separated by line breaks.
        const string sql = "create multiset table db1.t1 (id integer not null, amount decimal(10,2) default 0) unique primary index (id);"
                         + "sel a from t1 t join t2 on t.id = t2.id;insert into db1.t1 (id, name) values (1, 'x');"
                         + "update db1.t1 set name = 'y' where id = 1; drop table db1.t1;";

        var script = Parser.Teradata.Api.ReEmit(sql);

        // ReEmit normalizes the text. Keywords come out upper-case, integer becomes INT,
        // decimal(10,2) becomes NUMERIC(10, 2), sel becomes SELECT, join becomes INNER JOIN and
        // the alias gets AS. Each statement is ended by ";" and the statements are joined by line
        // breaks, with none after the last.
        Assert.Equal(
            "CREATE MULTISET TABLE db1.t1 (id INT NOT NULL, amount NUMERIC(10, 2) DEFAULT 0) UNIQUE PRIMARY INDEX (id);\n"
            + "SELECT a FROM t1 AS t INNER JOIN t2 ON t.id = t2.id;\n"
            + "INSERT INTO db1.t1 (id, name) VALUES (1, 'x');\n"
            + "UPDATE db1.t1 SET name = 'y' WHERE id = 1;\n"
            + "DROP TABLE db1.t1;",
            script);
    }

    [Fact]
    public void ReEmit_prints_order_by_case_in_exists_and_transactions()
    {
        // Already written in ReEmit's output form, so a correct round trip returns it unchanged.
        const string sql = "SELECT TOP 5 a FROM t ORDER BY a, b DESC;\n"
                         + "SELECT CASE WHEN a > 1 THEN 'x' ELSE 'y' END, CASE a WHEN 1 THEN 'z' END FROM t WHERE a IN (SELECT id FROM u);\n"
                         + "SELECT a FROM t WHERE a NOT IN (1, 2) AND EXISTS (SELECT id FROM u);\n";

        // BT;ET; is appended with no line break. It comes out as two full transaction statements
        // after the sql's own closing line break.
        var script = Parser.Teradata.Api.ReEmit(sql + "BT;ET;");

        Assert.Equal(sql + "BEGIN TRANSACTION;\nEND TRANSACTION;", script);
    }

    [Fact]
    public void ReEmit_keeps_extract_sample_over_and_create_table_as()
    {
        // SAMPLE with two sizes, QUALIFY with a window function, and CREATE VOLATILE TABLE ... AS
        // ... WITH DATA ON COMMIT all print back verbatim.
        const string sql = "SELECT EXTRACT(YEAR FROM dt) FROM shop.items SAMPLE 10, 20;\n"
                         + "SELECT a FROM t QUALIFY ROW_NUMBER() OVER (PARTITION BY b ORDER BY c DESC) = 1;\n"
                         + "CREATE VOLATILE TABLE vt AS (SELECT id FROM shop.items) WITH DATA ON COMMIT PRESERVE ROWS;";

        Assert.Equal(sql, Parser.Teradata.Api.ReEmit(sql));
    }

    [Fact]
    public void AnalyzePartitions_reads_range_partitioning_by_date_and_by_number()
    {
        // Monthly ranges from 2020-01-01 through 2020-06-30.
        var byDate = Parser.Teradata.Analyzer.Partitions.AnalyzePartitions(
            "CREATE TABLE db1.sales (id INTEGER, d DATE) PRIMARY INDEX (id) "
            + "PARTITION BY RANGE_N(d BETWEEN DATE '2020-01-01' AND DATE '2020-06-30' EACH INTERVAL '1' MONTH);");
        var byNumber = Parser.Teradata.Analyzer.Partitions.AnalyzePartitions(
            "CREATE TABLE db1.sales (id INTEGER) PRIMARY INDEX (id) PARTITION BY RANGE_N(id BETWEEN 1 AND 100 EACH 10);");

        var date = Assert.IsType<DatePartitioning>(byDate);
        Assert.Equal("d", date.ColumnName);
        // The boundaries are the first day of each month from January to June, six dates; June 30
        // itself is not a boundary.
        Assert.Equal(Enumerable.Range(1, 6).Select(m => new DateTime(2020, m, 1)), date.Boundaries);
        var number = Assert.IsType<SlicedNumericPartitioning>(byNumber);
        // BETWEEN 1 AND 100 EACH 10 gives From 1, To 100 and Slice 10, all as longs.
        Assert.Equal(("id", 1L, 100L, 10L), (number.ColumnName, number.From, number.To, number.Slice));
    }

    [Fact]
    public void AnalyzePartitions_without_a_partition_clause_gives_no_partitioning()
    {
        var result = Parser.Teradata.Analyzer.Partitions.AnalyzePartitions("CREATE TABLE db1.t1 (id INTEGER) PRIMARY INDEX (id);");

        Assert.IsType<NoPartitioning>(result);
    }

    [Fact]
    public void Malformed_script_gives_the_syntax_error_range_and_keeps_the_good_statements()
    {
        // The DROP is complete; the CREATE breaks off before its closing parenthesis.
        const string sql = "DROP TABLE db1.t1; CREATE TABLE db1.t2 (id INTEGER";

        var unit = Parser.Teradata.Api.ParseScript(sql);

        // The good DROP is kept as the only statement.
        Assert.IsType<DropStatementNode>(Assert.Single(unit.Statements));
        var error = Assert.Single(unit.SyntaxErrors);
        // The error range starts at CREATE and ends at the end of the script, so it covers the
        // whole broken statement.
        Assert.Equal(sql.IndexOf("CREATE", StringComparison.Ordinal), error.Offset);
        Assert.Equal(sql.Length, error.EndOffset);
    }

    // The last statement of a script needs no semicolon: the parser's look-ahead past the last
    // token must read as "no token" in its token tables.
    [Fact]
    public void Statement_without_a_closing_semicolon_parses_to_the_end_of_the_script()
    {
        var unit = Parser.Teradata.Api.ParseScript("SELECT a FROM t1 t JOIN t2 ON t.id = t2.id");

        Assert.Empty(unit.SyntaxErrors);
        Assert.IsType<SubquerySelectStatement>(Assert.Single(unit.Statements));
    }

    // GRANT and REVOKE keep their privileges, object and grantees for the assessment
    [Fact]
    public void Assessment_records_a_grant_per_privilege_and_grantee()
    {
        var unit = Parser.Teradata.Api.ParseScript(
            "CREATE TABLE shop.items (id INTEGER);\nGRANT SELECT, INSERT ON shop.items TO clerk, boss WITH GRANT OPTION;\n"
            + "REVOKE UPDATE (id) ON shop.items FROM clerk;");

        // The harvester wraps the Teradata extractor and collects from the parsed unit; the grants
        // are read from its result.
        var result = new Parser.Base.CombinedAssessmentHarvester(Parser.Teradata.TeradataAssessmentExtractor.Instance).Collect(unit, false);

        Assert.Empty(unit.SyntaxErrors);
        // One record per privilege and grantee, with privileges as the outer order: 2 privileges ×
        // 2 grantees give 4 GRANT records. REVOKE UPDATE (id) to one grantee gives 1 more.
        Assert.Equal(
            [("GRANT", "SELECT", "clerk"), ("GRANT", "SELECT", "boss"), ("GRANT", "INSERT", "clerk"), ("GRANT", "INSERT", "boss"), ("REVOKE", "UPDATE", "clerk")],
            result.Grants.Select(g => (g.Action, g.Privilege, g.GranteeName)));
        // The object is recorded as the two-part text shop.items on every record.
        Assert.All(result.Grants, g => Assert.Equal("shop.items", g.ObjectName));
    }

    // EXTRACT(field FROM source) reads in the select list and in WHERE
    [Fact]
    public void Extract_with_a_field_reads_wherever_it_stands()
    {
        var unit = Parser.Teradata.Api.ParseScript(
            "SELECT EXTRACT(YEAR FROM dt) FROM shop.items;\nSELECT id FROM shop.items WHERE EXTRACT(MONTH FROM dt) = 3;");

        Assert.Empty(unit.SyntaxErrors);
        // FindNodes runs per statement in order, so YEAR from the select list comes before MONTH
        // from the second statement's WHERE.
        Assert.Equal([Parser.Teradata.ExtractField.Year, Parser.Teradata.ExtractField.Month],
            unit.Statements.SelectMany(Parser.Base.Helper.FindNodes<ExtractFunctionExpression>).Select(e => e.GetField()));
    }

    // SAMPLE after the FROM list keeps its sizes
    [Fact]
    public void Sample_clause_keeps_its_sizes()
    {
        var unit = Parser.Teradata.Api.ParseScript(
            "SELECT id FROM shop.items SAMPLE 10;\nSELECT id FROM shop.items SAMPLE 0.25;\nSELECT id FROM shop.items SAMPLE 10, 20;");

        Assert.Empty(unit.SyntaxErrors);
        // SAMPLE is kept in the query block's Limit: 10 and 0.25 each give one size, and "10, 20"
        // gives two.
        Assert.Equal([1, 1, 2],
            unit.Statements.Cast<SubquerySelectStatement>().Select(s => s.Query.QueryBlock.Limit.LeftExpressions.Count));
    }

    // BT and ET are BEGIN TRANSACTION and END TRANSACTION
    [Fact]
    public void Bt_and_et_read_as_transaction_statements()
    {
        var unit = Parser.Teradata.Api.ParseScript("BT;\nET;");

        Assert.Empty(unit.SyntaxErrors);
        // Both read as BlockNode3 of kind Transaction; this assertion does not tell BT from ET.
        Assert.Equal([Parser.Teradata.BeginEndKind.Transaction, Parser.Teradata.BeginEndKind.Transaction],
            unit.Statements.Cast<BlockNode3>().Select(s => s.GetBeginEndKind()));
    }

    // ON COMMIT after AS (query) WITH [NO] DATA and the index clause after it
    [Fact]
    public void On_commit_reads_after_with_data()
    {
        var unit = Parser.Teradata.Api.ParseScript(
            "CREATE VOLATILE TABLE vt AS (SELECT id FROM shop.items) WITH DATA ON COMMIT PRESERVE ROWS;\n"
            + "CREATE VOLATILE TABLE vt AS (SELECT id FROM shop.items) WITH NO DATA ON COMMIT PRESERVE ROWS;\n"
            + "CREATE VOLATILE TABLE vt AS (SELECT id FROM shop.items) WITH DATA PRIMARY INDEX (id) ON COMMIT PRESERVE ROWS;");

        // Three statements, each differing only in WITH [NO] DATA and where PRIMARY INDEX stands.
        Assert.Empty(unit.SyntaxErrors);
        Assert.Equal(3, unit.Statements.Count);
        // Cast throws if any statement is not a CreateTableStatement5, and each must keep PRESERVE
        // ROWS.
        Assert.All(unit.Statements.Cast<CreateTableStatement5>(),
            s => Assert.Equal(Parser.Teradata.OnCommitRowsType.Preserve, s.GetOnCommitRows()));
    }

    // the FORMAT phrase in parentheses after a select item
    [Fact]
    public void Format_phrase_after_a_select_item_reads()
    {
        // The FORMAT phrase must parse without splitting the statement or adding an error.
        var unit = Parser.Teradata.Api.ParseScript("SELECT id (FORMAT '999') FROM shop.items;");

        Assert.Empty(unit.SyntaxErrors);
        Assert.IsType<SubquerySelectStatement>(Assert.Single(unit.Statements));
    }

    // SUBSTRING with FROM and FOR, POSITION with IN, and EXISTS (subquery) read
    [Fact]
    public void Substring_position_and_exists_read_in_their_keyword_forms()
    {
        var unit = Parser.Teradata.Api.ParseScript(
            "SELECT SUBSTRING(a FROM 1 FOR 2) FROM t;\nSELECT POSITION('a' IN b) FROM t;\n"
            + "SELECT a FROM t WHERE EXISTS (SELECT 1 FROM u WHERE u.id = t.id);");

        Assert.Empty(unit.SyntaxErrors);
        // SUBSTRING(a FROM 1 FOR 2) gives three arguments and POSITION('a' IN b) gives two, both
        // as ExtractFunctionExpression; the EXISTS statement adds none.
        Assert.Equal([3, 2], unit.Statements.SelectMany(Parser.Base.Helper.FindNodes<ExtractFunctionExpression>).Select(f => f.Arguments.Count));
        // The EXISTS in the third statement keeps its subquery.
        Assert.NotNull(Assert.Single(Parser.Base.Helper.FindNodes<ExistsExpression>(unit.Statements[2])).Query);
    }

    [Fact]
    public void ReEmit_prints_merge_and_collect_statistics()
    {
        const string sql = "MERGE INTO t USING u ON t.id = u.id WHEN MATCHED THEN UPDATE SET x = u.x WHEN NOT MATCHED THEN INSERT (id, x) VALUES (u.id, u.x);\n"
                         + "COLLECT STATISTICS ON t COLUMN (id);";

        // MERGE and COLLECT STATISTICS must print back exactly as written.
        Assert.Equal(sql, Parser.Teradata.Api.ReEmit(sql));
    }

    // a MERGE's UPDATE SET target followed by a parenthesized value list keeps every value
    [Fact]
    public void Merge_update_set_with_a_value_list_keeps_the_values()
    {
        var unit = Parser.Teradata.Api.ParseScript("MERGE INTO t USING u ON t.id = u.id WHEN MATCHED THEN UPDATE SET x (1, 2, 3);");

        Assert.Empty(unit.SyntaxErrors);
        var list = Assert.IsType<TeradataParenthesizedExpression>(Assert.Single(Parser.Base.Helper.FindNodes<AssignmentValueNode>(unit.Statements[0])).Value);
        // The first value is in Operand and the rest are in Items; prepending Operand restores 1,
        // 2, 3 in order before their texts are compared.
        Assert.Equal(["1", "2", "3"], list.Items.Prepend(list.Operand).Select(e => ((NamedNodeBase)e).GetText()));
    }

    // IS [NOT] NULL, [NOT] LIKE, CAST(x AS type) and DATE 'literal' print back as read
    [Fact]
    public void ReEmit_prints_null_tests_like_cast_and_date_literals()
    {
        const string sql = "SELECT id FROM t WHERE id IS NOT NULL AND name NOT LIKE 'a%' AND d > DATE '2024-01-01';\n"
                         + "SELECT CASE WHEN x IS NULL THEN CAST(y AS VARCHAR(10)) END FROM t WHERE name LIKE 'b%';";

        // The null tests, LIKE forms, CAST and the DATE literal must all print back exactly as
        // written.
        Assert.Equal(sql, Parser.Teradata.Api.ReEmit(sql));
    }

    // the same statements go through Omni to SQL Server as SQL Server's own parse of them prints
    [Fact]
    public void Null_tests_like_cast_and_date_literals_reach_SQL_Server_through_Omni()
    {
        var unit = Parser.Teradata.Api.ParseScript(
            "SELECT id FROM t WHERE id IS NOT NULL AND name NOT LIKE 'a%' AND d > DATE '2024-01-01';\n"
            + "SELECT CASE WHEN x IS NULL THEN CAST(y AS VARCHAR(10)) END FROM t WHERE name LIKE 'b%';");
        // The expected text writes Teradata's DATE '2024-01-01' as CAST('2024-01-01' AS DATE); the
        // Omni path must produce the same tree shape for it.
        var expected = Parser.TSQL.SqlServer.Api.ParseScript(
            "SELECT id FROM t WHERE id IS NOT NULL AND name NOT LIKE 'a%' AND d > CAST('2024-01-01' AS DATE);\n"
            + "SELECT CASE WHEN x IS NULL THEN CAST(y AS VARCHAR(10)) END FROM t WHERE name LIKE 'b%';");

        // Printed strings are compared, so the two trees only need to print identically.
        Assert.Equal(new Parser.TSQL.SqlServer.StringOutput().Script(expected.Statements.Cast<Parser.Base.AstNode>()), SqlServerText(unit));
    }

    // ORDER BY after SAMPLE reads, is printed back and reaches SQL Server after the
    // select list and the table (the SQL Server printer writes keywords as placeholders)
    [Fact]
    public void Order_by_after_sample_reads_and_reaches_ReEmit_and_SQL_Server()
    {
        const string sql = "SELECT id FROM shop.items SAMPLE 10 ORDER BY id;";
        var unit = Parser.Teradata.Api.ParseScript(sql);

        Assert.Empty(unit.SyntaxErrors);
        // ORDER BY after SAMPLE must survive the Teradata round trip unchanged.
        Assert.Equal(sql, Parser.Teradata.Api.ReEmit(sql));
        // Singleline lets . cross line breaks. The pattern requires id, then items, then the
        // marker, then id again, in that order.
        Assert.Matches(new Regex("id.*items.*#-322482161.*id", RegexOptions.Singleline), SqlServerText(unit));   // ORDER BY
    }

    // DISTINCT in a call's argument list stays on the call through ReEmit, and reaches
    // SQL Server as the SQL Server parser reads the same statement
    [Fact]
    public void Distinct_in_a_call_reaches_ReEmit_and_SQL_Server()
    {
        const string sql = "SELECT COUNT(DISTINCT cust_id) FROM shop.orders;";

        Assert.Equal(sql, Parser.Teradata.Api.ReEmit(sql));
        // The expected side is SQL Server parsing and printing the same statement directly.
        Assert.Equal(
            new Parser.TSQL.SqlServer.StringOutput().Script(Parser.TSQL.SqlServer.Api.ParseScript(sql).Statements.Cast<Parser.Base.AstNode>()),
            SqlServerText(Parser.Teradata.Api.ParseScript(sql)));
    }

    // a window function keeps its OVER (partitions, orderings, frame) through Omni to SQL Server,
    // and ReEmit prints its ROWS or RANGE frame
    [Fact]
    public void Window_function_keeps_its_over_to_sql_server_and_its_frame_through_ReEmit()
    {
        // Three frame forms: a single bound, a RANGE BETWEEN, and numeric PRECEDING and FOLLOWING
        // bounds.
        const string frames = "SELECT SUM(x) OVER (PARTITION BY g ORDER BY id ROWS UNBOUNDED PRECEDING) FROM t;\n"
                            + "SELECT MAX(x) OVER (ORDER BY id RANGE BETWEEN CURRENT ROW AND UNBOUNDED FOLLOWING) FROM t;\n"
                            + "SELECT MIN(x) OVER (ROWS BETWEEN 2 PRECEDING AND 1 FOLLOWING) FROM t;";
        // A separate script for the SQL Server check: a ROWS frame, and a ROW_NUMBER window inside
        // QUALIFY.
        var unit = Parser.Teradata.Api.ParseScript(
            "SELECT id, SUM(x) OVER (PARTITION BY grp ORDER BY pos ROWS BETWEEN 2 PRECEDING AND CURRENT ROW) FROM t;\n"
            + "SELECT id FROM t QUALIFY ROW_NUMBER() OVER (PARTITION BY grp ORDER BY pos DESC) = 1;");

        var text = SqlServerText(unit);

        Assert.Equal(frames, Parser.Teradata.Api.ReEmit(frames));
        var at = 0;
        // Each search starts at the previous match, so the parts must appear in this order; the
        // part itself is the assertion message when one is missing.
        foreach (var part in new[] { "SUM(x)", "OVER", "grp", "pos", "ROWS", "BETWEEN", "2", "PRECEDING", "ROW_NUMBER()", "OVER", "grp", "pos" })
        {
            at = text.IndexOf(part, at, StringComparison.Ordinal);
            Assert.True(at >= 0, part);
        }
    }

    private static string SqlServerText(Parser.Base.BaseCompilationUnit unit)
    {
        // Each Teradata statement is converted to its Omni form, and FromOmni builds a SQL Server
        // unit from them. Cast throws if a statement is not a Parser.Teradata.Ast.Statement.
        var back = Parser.TSQL.SqlServer.Api.FromOmni(unit.Statements.Cast<Parser.Teradata.Ast.Statement>().Select(s => s.AsOmniStatement()));
        return new Parser.TSQL.SqlServer.StringOutput().Script(back.Statements.Cast<Parser.Base.AstNode>());
    }

    // A column whose name holds the word partition does not hide the clause
    [Fact]
    public void AnalyzePartitions_skips_a_column_name_holding_the_word_partition()
    {
        // The column partition_no contains the word partition, yet the real PARTITION BY clause
        // after PRIMARY INDEX must still be found.
        var result = Parser.Teradata.Analyzer.Partitions.AnalyzePartitions(
            "CREATE TABLE db1.sales (id INTEGER, partition_no INTEGER) PRIMARY INDEX (id) PARTITION BY RANGE_N(id BETWEEN 1 AND 100 EACH 10);");

        Assert.IsType<SlicedNumericPartitioning>(result);
    }
}
