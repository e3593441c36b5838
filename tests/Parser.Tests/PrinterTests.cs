/*
 * Parses T-SQL scripts with each dialect's Api.ParseScript, prints them back with that dialect's
 * StringOutput.Script, and checks that identifiers, literals and keyword placeholders appear in
 * the expected order. Print is the shared parse-then-print path for SQL Server, and InOrder is the
 * order check most tests end with. Synapse, FabricWarehouse and Sybase outputs are built inline in
 * the tests that compare dialects. Several tests first translate the parsed statements through
 * Api.AsOmni and Api.FromOmni, then check the printed text or the tree that comes back.
 */
using System.Linq;
using Parser.Base;
using Xunit;

namespace Parser.Tests;

/// <summary>
/// The SQL Server printer (Parser.TSQL.SqlServer.StringOutput over the shared T-SQL printer) writes
/// a parsed script back. Keywords are hidden words: the printer writes their placeholders ("#" + id)
/// and the base writer's separators by name, so the tests look for identifiers, literals and the
/// placeholders in their order.
/// </summary>
public class PrinterTests
{
    /// <summary>
    /// Parses and prints in one step; a script the parser rejects makes ParseScript throw
    /// TranspilationException, so the test fails there rather than at an assertion.
    /// </summary>
    private static string Print(string sql)
    {
        var unit = Parser.TSQL.SqlServer.Api.ParseScript(sql);
        // Script takes a sequence of AstNode, so the parsed statements are cast before all of them
        // are printed into one string.
        return new Parser.TSQL.SqlServer.StringOutput().Script(unit.Statements.Cast<AstNode>());
    }

    /// <summary>
    /// Checks that the parts occur in the given order without overlapping, with anything allowed
    /// between them. For text "x#1y" and parts "x", "y": "x" is found at 0, so the next search
    /// starts at 1 and finds "y" at 3. A part listed twice needs two separate occurrences.
    /// </summary>
    private static void InOrder(string text, params string[] parts)
    {
        var at = 0;
        foreach (var part in parts)
        {
            // An ordinal search, so culture rules play no part in matching the "#" placeholders or
            // letter case.
            var next = text.IndexOf(part, at, System.StringComparison.Ordinal);
            Assert.True(next >= 0, $"'{part}' missing after position {at} in: {text}");
            // The next search starts after the whole match, not one character on, so a later part
            // can never be found inside an earlier one.
            at = next + part.Length;
        }
    }

    [Fact]
    public void StringOutput_prints_a_parsed_create_table_select_with_join_and_insert_back()
    {
        // Three statements print into one text, and each InOrder call below searches that whole
        // text again from position 0.
        var text = Print(
            "CREATE TABLE dbo.Orders (Id INT NOT NULL PRIMARY KEY, Amount DECIMAL(10, 2) CHECK (Amount > 0));\n"
            + "SELECT a.id, COUNT(*) AS n FROM dbo.t1 a INNER JOIN t2 b ON a.id = b.id WHERE a.id > 1 GROUP BY a.id;\n"
            + "INSERT INTO dbo.t1 (id, name) VALUES (1, 'x');");

        var dot = "#-322504098";
        // "(10Comma2)" shows DECIMAL's precision and scale joined by the comma separator written
        // as its name, with no space; the second "Amount" is the column inside the CHECK
        // condition.
        InOrder(text, "dbo" + dot + "Orders", "Id", "Amount", "(10Comma2)", "Amount");
        InOrder(text, "a" + dot + "id", "COUNT", "n", "dbo" + dot + "t1", "a", "t2", "b",
            "a" + dot + "id", "b" + dot + "id",
            "#-322481723", "a" + dot + "id", "1",   // the filter clause, then its condition
            "a" + dot + "id");
        // The INSERT target, its column list and then its VALUES, with the string literal keeping
        // its quotes.
        InOrder(text, "dbo" + dot + "t1", "id", "name", "1", "'x'");
    }

    [Fact]
    public void A_window_and_an_order_by_print_their_partition_and_order_keywords_frame_bounds_and_the_descending_flag()
    {
        // Two window functions followed by the query's own ORDER BY.
        var text = Print("SELECT ROW_NUMBER() OVER (PARTITION BY a ORDER BY b DESC), "
            + "SUM(x) OVER (ORDER BY b ROWS BETWEEN UNBOUNDED PRECEDING AND CURRENT ROW) FROM t ORDER BY a DESC;");

        // The same placeholder is expected both for ORDER BY inside OVER and for the query's ORDER
        // BY, and the descending placeholder follows b inside the window and a at the end.
        const string orderKeyword = "#-322482161", descending = "#-322466815";
        // The second OVER has to come after the first window's closing parenthesis, and its frame
        // bound placeholders stand between b and that window's ")".
        InOrder(text, "OVER", "(", "#-322481475", "a", orderKeyword, "b", descending, ")",
            "OVER", "(", orderKeyword, "b", "#-322481373", "#-322481521", ")",   // UNBOUNDED PRECEDING, CURRENT ROW
            "t", orderKeyword, "a", descending);
    }

    [Fact]
    public void Common_table_expressions_print_the_with_keyword_and_a_list_separator_between_them()
    {
        // Two common table expressions; the script ends with a semicolon.
        var text = Print("WITH a AS (SELECT 1 AS x), b AS (SELECT 2 AS y) SELECT x FROM a;");

        // ")#-322508515" expects the placeholder right after the first CTE's closing parenthesis,
        // with no separator in between.
        InOrder(text, "#-322467341", "a", "1", "x", ")#-322508515", "b", "2", "y", ")", "x", "a");
        // The printed text holds no literal ";", although the input ends with one.
        Assert.DoesNotContain(";", text);
    }

    [Fact]
    public void Function_forms_predicates_and_hints_print_their_own_keywords()
    {
        var text = Print("SELECT CAST(a AS INT), PARSE(a AS INT USING 'en-US'), LEAD(a, 1, 0) OVER (ORDER BY b) FROM t "
            + "WHERE a IS NOT NULL AND EXISTS (SELECT 1 FROM u) OPTION (OPTIMIZE FOR (@p = 1));");

        // CAST and PARSE are expected to print the same placeholder for their AS.
        const string asKeyword = "#-322467819";
        // Each function placeholder is followed directly by "(" and its first argument, with no
        // separator in between.
        InOrder(text, "#-322561486(a", asKeyword, ")",
            "#-322443282(a", asKeyword, "#-322467830", "'en-US')",   // PARSE ... USING 'culture' inside its parentheses
            "#-322440624(a", "1", "0)",
            "a", "#-322481650", "NOT", "#-322465068",                 // IS NOT NULL
            "#-322481416", "(", "1", "u)",                            // EXISTS (subquery)
            "#-322480771", "@p");                                     // OPTIMIZE FOR (@p = 1)
    }

    [Fact]
    public void Update_top_use_and_output_parameters_print_their_own_keywords()
    {
        var text = Print("UPDATE TOP (10) PERCENT t SET a = 1 WHERE c = 3;\nSELECT TOP (5) WITH TIES a FROM t ORDER BY a;\n"
            + "USE mydb;\nEXEC dbo.p @a = 1, @b OUTPUT;");

        // UPDATE TOP and SELECT TOP are expected to print the same placeholder.
        const string top = "#-322481704";
        // TOP's value keeps its parentheses ("(10)"), and WITH TIES starts with the same
        // placeholder that begins the CTE list in the test above.
        InOrder(text, "#-322447140", top, "(10)", "#-322467462", "t", "#-322478693", "a", "1",   // UPDATE TOP (10) PERCENT t SET
            "SELECT", top, "(5)", "#-322467341", "#-322481714", "a",                           // TOP (5) WITH TIES
            "#-322478511", "mydb",                                                           // USE mydb
            "@b", "#-322479758");                                                            // @b OUTPUT
    }

    [Fact]
    public void Grant_revoke_and_deny_print_their_recipients_after_their_own_keywords()
    {
        // Three permission statements in one script, each on the same table.
        var text = Print("GRANT SELECT ON dbo.t TO u1;\nREVOKE SELECT ON dbo.t FROM u2;\nDENY SELECT ON dbo.t TO u3;");

        // GRANT and DENY share the TO placeholder; REVOKE is expected to print a different one
        // before its principal.
        const string to = "#-322467279";
        InOrder(text, "#-322510142", "t", to, "u1",
            "#-322510100", "t", "#-322466470", "u2",   // REVOKE ... FROM
            "#-322465890", "t", to, "u3");               // DENY, which the printer did not dispatch
    }

    [Fact]
    public void Control_of_flow_statements_print_their_own_keywords()
    {
        // A loop with IF, BREAK and CONTINUE, then a function whose body returns its parameter.
        var text = Print("WHILE @i < 10 BEGIN IF @i = 5 BREAK; CONTINUE; END;\n"
            + "CREATE FUNCTION dbo.f (@a INT) RETURNS INT AS BEGIN RETURN @a; END;");

        InOrder(text, "#-322476402", "@i", "10",   // WHILE
            "@i", "5", "#-322476390",               // BREAK
            "#-322476181",                          // CONTINUE
            "#-322476170", "@a");                   // RETURN @a
    }

    [Fact]
    public void Query_hints_print_the_values_each_parser_stores_in_the_shared_synapse_and_warehouse_printers()
    {
        // The SQL Server printer writes these hint names as plain text, while the Synapse and
        // warehouse outputs below are checked for placeholders instead.
        var shared = Print("SELECT a FROM t OPTION (MAXDOP 2, FAST 10, MAXRECURSION 5, MAX_GRANT_PERCENT = 3);");
        var synapse = new Parser.TSQL.Synapse.StringOutput().Script(
            Parser.TSQL.Synapse.Api.ParseScript("SELECT a FROM t OPTION (MAXDOP 2, FAST 10);").Statements.Cast<AstNode>());
        var warehouse = new Parser.TSQL.FabricWarehouse.StringOutput().Script(
            Parser.TSQL.FabricWarehouse.Api.ParseScript("SELECT a FROM t OPTION (MAX_GRANT_PERCENT = 3, MAXDOP 2);")
                .Statements.Cast<AstNode>());

        InOrder(shared, "MAXDOP", "2", "FAST", "10", "MAXRECURSION", "5", "MAX_GRANT_PERCENT", "3");
        // Synapse and the warehouse print MAXDOP with the same placeholder, each followed by the
        // value the parser stored.
        InOrder(synapse, "#-322467577", "2", "#-322480657", "10");                        // MAXDOP, FAST
        InOrder(warehouse, "#-322480236", "3", "#-322467577", "2");                        // MAX_GRANT_PERCENT, MAXDOP
        // Assert.All runs the same check on each of the three texts and names the one that fails.
        Assert.All(new[] { shared, synapse, warehouse }, text => Assert.DoesNotContain("?", text));
    }

    [Fact]
    public void Offset_fetch_and_a_table_variable_print_their_rows_keywords_and_column_list()
    {
        var text = Print("SELECT a FROM t ORDER BY a OFFSET 0 ROWS FETCH NEXT 5 ROWS ONLY;\n"
            + "DECLARE @t TABLE (a INT, b VARCHAR(10));");

        // "0#-322482125" expects the ROWS placeholder right after the number, with no separator,
        // while "FETCH NEXT" is written as plain text.
        InOrder(text, "OFFSET", "0#-322482125", "FETCH NEXT", "5#-322482092",   // ROWS, ROWS ONLY
            "@t", "(", "a", "b", "(10)", ")");
    }

    [Fact]
    public void A_Synapse_revoke_prints_its_principals_after_the_from_keyword()
    {
        // The same REVOKE as in the SQL Server test above, parsed and printed by the Synapse
        // dialect.
        var text = new Parser.TSQL.Synapse.StringOutput().Script(
            Parser.TSQL.Synapse.Api.ParseScript("REVOKE SELECT ON dbo.t FROM u2;").Statements.Cast<AstNode>());

        InOrder(text, "#-322510100", "t", "#-322466470", "u2");
        Assert.DoesNotContain("#-322467279", text);   // TO
    }

    [Fact]
    public void A_SQL_Server_script_translated_to_Omni_and_back_prints_as_the_parsed_one()
    {
        // Three statements of different kinds, so the round trip through Omni covers DDL, a join
        // query and an insert.
        var unit = Parser.TSQL.SqlServer.Api.ParseScript(
            "CREATE TABLE dbo.Orders (Id INT NOT NULL PRIMARY KEY, Name NVARCHAR(100) NULL);\n"
            + "SELECT a.id, b.name FROM dbo.t1 a INNER JOIN dbo.t2 b ON a.id = b.id WHERE a.id > 1;\n"
            + "INSERT INTO dbo.t1 (id, name) VALUES (1, 'x');");
        // AsOmni takes Statement values, so the parsed statements are cast and kept in a list for
        // the comparisons below.
        var statements = unit.Statements.Cast<Parser.TSQL.Base.Ast.Statement>().ToList();

        var omni = Parser.TSQL.SqlServer.Api.AsOmni(statements);
        var back = Parser.TSQL.SqlServer.Api.FromOmni(omni);

        // The Omni statements are checked by type name, one per statement and in script order.
        Assert.Equal(["CreateTable", "Select", "Insert"], omni.Select(o => o.GetType().Name));
        // The statements that come back have the same types, in the same order, as the parsed
        // ones.
        Assert.Equal(statements.Select(s => s.GetType()), back.Statements.Select(s => s.GetType()));
        // The round trip is judged by printed text: both lists are printed by fresh printers and
        // the two strings must be equal.
        Assert.Equal(new Parser.TSQL.SqlServer.StringOutput().Script(statements.Cast<AstNode>()),
            new Parser.TSQL.SqlServer.StringOutput().Script(back.Statements.Cast<AstNode>()));
    }

    [Fact]
    public void A_Synapse_first_value_over_and_the_full_text_predicates_print_their_names_and_literals_in_order()
    {
        // One Synapse query holding a window function and three full-text predicates, with the
        // column list, a wildcard and PROPERTY as their targets.
        var text = new Parser.TSQL.Synapse.StringOutput().Script(Parser.TSQL.Synapse.Api.ParseScript(
            "SELECT FIRST_VALUE(a) OVER (ORDER BY b) FROM t WHERE CONTAINS((c1, c2), 'x', LANGUAGE 1033) "
            + "AND FREETEXT(*, 'y') AND CONTAINS(PROPERTY(c3, 'Title'), 'z');").Statements.Cast<AstNode>());

        InOrder(text, "#-322440579", "a", "#-322481387", "b", "t",        // FIRST_VALUE (a) OVER (ORDER BY b)
            "#-322524978", "c1", "c2", "'x'", "#-322527057", "1033",    // CONTAINS ((c1, c2), 'x', LANGUAGE 1033)
            "#-322483358", "#-322476199", "'y'",                        // FREETEXT (*, 'y')
            "#-322696920", "c3", "'Title'", "'z'");                     // PROPERTY (c3, 'Title')
    }

    [Fact]
    public void A_cursor_declared_without_an_update_mode_prints_in_the_SQL_Server_Synapse_and_warehouse_printers()
    {
        // One cursor declaration, parsed and printed by each of the three dialects.
        const string sql = "DECLARE c CURSOR FAST_FORWARD FOR SELECT a FROM t;";
        var synapse = new Parser.TSQL.Synapse.StringOutput().Script(
            Parser.TSQL.Synapse.Api.ParseScript(sql).Statements.Cast<AstNode>());
        var warehouse = new Parser.TSQL.FabricWarehouse.StringOutput().Script(
            Parser.TSQL.FabricWarehouse.Api.ParseScript(sql).Statements.Cast<AstNode>());

        // InOrder raises its own assertion, so Assert.All fails for any of the three texts that
        // lacks the cursor name, option placeholder, column and table in order.
        Assert.All(new[] { Print(sql), synapse, warehouse }, text => InOrder(text, "c", "#-322479932", "a", "t"));   // FAST_FORWARD
    }

    [Fact]
    public void Query_hint_values_survive_the_translation_to_Omni_and_back()
    {
        // Only SQL Server hints this time, and they go through Omni before printing.
        var statements = Parser.TSQL.SqlServer.Api.ParseScript("SELECT a FROM t OPTION (MAXDOP 2, FAST 10, MAXRECURSION 5);")
            .Statements.Cast<Parser.TSQL.Base.Ast.Statement>().ToList();

        var back = Parser.TSQL.SqlServer.Api.FromOmni(Parser.TSQL.SqlServer.Api.AsOmni(statements));
        var text = new Parser.TSQL.SqlServer.StringOutput().Script(back.Statements.Cast<AstNode>());

        // Each hint's name and value must still appear in order after the round trip.
        InOrder(text, "MAXDOP", "2", "FAST", "10", "MAXRECURSION", "5");
        Assert.DoesNotContain("?", text);
    }

    [Fact]
    public void Columnstore_indexes_print_their_name_and_table()
    {
        // One nonclustered index with a column list and one clustered index without one.
        var text = Print("CREATE NONCLUSTERED COLUMNSTORE INDEX ix ON dbo.t (a, b);\nCREATE CLUSTERED COLUMNSTORE INDEX cci ON dbo.u;");

        // "COLUMNSTORE" and "ON" are expected as plain text, each followed by the index name and
        // then the table.
        InOrder(text, "COLUMNSTORE", "ix", "ON", "t", "COLUMNSTORE", "cci", "ON", "u");
    }

    [Fact]
    public void A_Sybase_script_prints_its_batch_separators_and_user_type_names_and_an_alter_table_read_as_text_prints_nothing()
    {
        // A Sybase script that uses GO lines instead of semicolons and puts a user type on a
        // column.
        var text = new Parser.TSQL.Sybase.StringOutput().Script(Parser.TSQL.Sybase.Api.ParseScript(
            "SELECT 1\nGO\nALTER TABLE t MODIFY c INT\nGO\nCREATE TABLE t2 (a dbo.mytype)\n").Statements.Cast<AstNode>());

        // GO has its own placeholder, expected once after each of the first two batches.
        const string go = "#-322481757";
        InOrder(text, "1", go, go, "t2", "a", "DBO.MYTYPE");   // the user type's name as DataTypeSpecifier writes it
        // The position just after the first GO placeholder, where the ALTER TABLE batch starts.
        var first = text.IndexOf(go, System.StringComparison.Ordinal) + go.Length;
        // The text between the two GO placeholders, with every "Space" name removed, must be empty
        // or whitespace. If the second GO were absent, IndexOf would give -1 and the range would
        // throw.
        Assert.True(string.IsNullOrWhiteSpace(text[first..text.IndexOf(go, first, System.StringComparison.Ordinal)].Replace("Space", "")));
    }

    // a column whose only constraint is left out of the DDL without constraints leaves the indent as it
    // found it, so the closing parenthesis stands at the margin
    [Fact]
    public void Ddl_without_constraints_of_a_column_with_only_a_check_closes_at_the_margin()
    {
        // This CREATE TABLE has no semicolon, and its only statement is cast straight to the table
        // node.
        var table = (CreateTableStatement7)Parser.TSQL.SqlServer.Api.ParseScript("CREATE TABLE t (a INT CHECK (a > 0), b INT)").Statements[0];

        // TrimEnd drops trailing whitespace, so the text must end with a newline and then ")",
        // meaning the parenthesis stands in the first column.
        Assert.EndsWith("\n)", table.ToDdlNoConstraints().TrimEnd());
    }

    // XML(CONTENT|DOCUMENT schema) keeps its keyword, old-style RAISERROR gets no closing parenthesis,
    // DROP INDEX separates its indexes and a GROUPING SETS item keeps its sets
    [Theory]
    [InlineData("CREATE TABLE t (x XML(CONTENT dbo.sc))", "CONTENT", 1)]
    [InlineData("CREATE TABLE t (x XML(DOCUMENT dbo.sc))", "DOCUMENT", 1)]
    [InlineData("RAISERROR 50001 'msg'", ")", 0)]
    [InlineData("DROP INDEX ix1 ON dbo.t1, ix2 ON dbo.t2", "t1CommaSpaceix2", 1)]
    [InlineData("SELECT a FROM t GROUP BY a, GROUPING SETS ((a), (b))", "(OpenParenaCloseParenCommaSpaceOpenParenbCloseParen)", 1)]
    public void The_printer_writes_what_it_read(string sql, string part, int count)
    {
        // Each row gives the script, a fragment and how many times the fragment must occur in the
        // printed text.
        var text = Print(sql);

        // Splitting on the fragment gives one more piece than it has non-overlapping matches:
        // "aXbXc" split on "X" gives three pieces, so a count of 2. A count of 0, as in the
        // RAISERROR row, means the fragment must not occur at all.
        Assert.Equal(count, text.Split(part).Length - 1);
    }

    // Old-style outer joins become joins on the way back from Omni: a table that no old-style
    // comparison joins stays in FROM, and two join comparisons with a literal filter on the joined
    // table make one ON condition. Each ON names only tables joined before it, whatever order the
    // WHERE lists them in; a comparison keeps its operator, and one that no ON takes stays in WHERE.
    [Theory]
    [InlineData("SELECT a.id FROM t1 a, t2 b, t3 c WHERE a.id *= b.id AND c.k = 1", "t1 t2 b t3 c k 1")]
    [InlineData("SELECT a.id FROM t1 a, t2 b WHERE a.id *= b.id AND a.k *= b.k AND b.z *= 5", "t1 t2 id id k k z 5")]
    [InlineData("SELECT a.id FROM t1 a, t2 b, t3 c WHERE b.x = c.x AND a.k *= b.k", "t1 t2 k k t3 x x")]
    [InlineData("SELECT t.id FROM t1 t, t2 x, t3 y WHERE x.a *= t.a AND y.b *= x.b", "t2 t1 a a t3 b b")]
    [InlineData("SELECT a.id FROM t1 a, t2 b WHERE a.id *= b.id AND a.x <> b.y", "t1 t2 id id x <> y")]
    [InlineData("SELECT a.id FROM t1 a, t2 b, t3 c WHERE a.id *= b.id AND b.x < c.y", "t1 t2 id id t3 x < y")]
    [InlineData("SELECT a.id FROM t1 a, t2 b WHERE a.id *= b.id AND a.x = a.y", "t1 t2 id id x = y")]
    public void Old_style_joins_translated_to_Omni_and_back_keep_every_table_and_condition(string sql, string parts)
    {
        // Old-style outer joins written with *= in WHERE.
        var statements = Parser.TSQL.SqlServer.Api.ParseScript(sql).Statements.Cast<Parser.TSQL.Base.Ast.Statement>().ToList();

        // The statements go to Omni and back, which is where the joins are rebuilt, before
        // anything is printed.
        var back = Parser.TSQL.SqlServer.Api.FromOmni(Parser.TSQL.SqlServer.Api.AsOmni(statements));

        // Each row's expected parts are split on spaces and checked in order. In the first row,
        // t3, its alias c and its filter k 1 must come after t2 b.
        InOrder(new Parser.TSQL.SqlServer.StringOutput().Script(back.Statements.Cast<AstNode>()), parts.Split(' '));
    }

    // TRY_CONVERT with a style stays a try form on the way back from Omni, so a failed conversion
    // still gives NULL.
    [Fact]
    public void Try_convert_translated_to_Omni_and_back_stays_a_try_convert()
    {
        // TRY_CONVERT with a style argument.
        var statements = Parser.TSQL.SqlServer.Api.ParseScript("SELECT TRY_CONVERT(int, a, 1) FROM t").Statements.Cast<Parser.TSQL.Base.Ast.Statement>().ToList();

        // The statements go to Omni and back.
        var back = Parser.TSQL.SqlServer.Api.FromOmni(Parser.TSQL.SqlServer.Api.AsOmni(statements));

        // Exactly one TryConvertFunction must remain anywhere under the returned statements.
        Assert.Single(back.Statements.SelectMany(s => s.GetAllChildrenRecursivelyOfType<TryConvertFunction>()));
    }
}
