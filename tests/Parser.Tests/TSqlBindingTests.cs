using System.Linq;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.FabricWarehouse.Binding;
using Xunit;

namespace Parser.Tests;

// Binding on SQL Server scripts: SqlServerBinder over the SQL Server parser's tree.
public class TSqlBindingTests
{
    [Fact]
    public void SqlServerBinder_lists_the_unresolved_columns_and_tables_of_a_script()
    {
        const string sql = "CREATE TABLE dbo.orders (id INT NOT NULL, amount DECIMAL(10, 2));\n"
                         + "SELECT o.id, o.amount, discount FROM dbo.orders o WHERE o.id > 1;\n"
                         + "UPDATE dbo.orders SET amount = 0 WHERE id = 2;\n"
                         + "SELECT x FROM dbo.missing_table;";
        var unit = Parser.TSQL.SqlServer.Api.ParseScript(sql);
        var binder = new Parser.TSQL.SqlServer.Binding.SqlServerBinder();

        Assert.True(binder.Bind(unit));
        Assert.Equal(0, binder.SuppressedBindFailures);
        var unresolved = binder.GetUnresolvedReferences(unit.Statements.Cast<IStatement>().ToArray());

        // The declared table's columns (qualified, bare and in UPDATE) resolve; the unknown column,
        // the unknown table and the column read from it do not.
        Assert.Equal(
            [("discount", InvalidReferenceType.Column, "discount"),
             ("missing_table.x", InvalidReferenceType.Column, "x"),
             ("dbo.missing_table", InvalidReferenceType.Object, "dbo.missing_table")],
            unresolved.Select(u => (u.Reference.ToString(), u.Type, sql.Substring(u.Range.Offset, u.Range.Length))));
    }

    [Fact]
    public void FabricWarehouseBinder_lists_the_unresolved_columns_and_tables_of_a_script()
    {
        const string sql = "CREATE TABLE dbo.orders (id INT NOT NULL, amount DECIMAL(10, 2));\n"
                         + "SELECT o.id, o.amount, discount FROM dbo.orders o WHERE o.id > 1;\n"
                         + "UPDATE dbo.orders SET amount = 0 WHERE id = 2;\n"
                         + "SELECT x FROM dbo.missing_table;\n"
                         + "DELETE FROM dbo.missing_table;";
        var unit = Parser.TSQL.FabricWarehouse.Api.ParseScript(sql);
        var binder = new Parser.TSQL.FabricWarehouse.Binding.FabricWarehouseBinder();

        Assert.True(binder.Bind(unit));
        Assert.Equal(0, binder.SuppressedBindFailures);
        var unresolved = binder.GetUnresolvedReferences(unit.Statements.Cast<IStatement>().ToArray());

        // The declared table's columns resolve; the unknown column does not, and the unknown table is named
        // under the column read from it (a FROM source is declared whether found or not) and as the DELETE target.
        Assert.Equal(
            [("discount", InvalidReferenceType.Column, "discount"),
             ("dbo.missing_table.x", InvalidReferenceType.Column, "x"),
             ("dbo.missing_table", InvalidReferenceType.Reference, "dbo.missing_table")],
            unresolved.Select(u => (u.Reference.ToString(), u.Type, sql.Substring(u.Range.Offset, u.Range.Length))));
    }

    [Fact]
    public void FabricWarehouseBinder_resolves_the_key_columns_of_a_table_constraint()
    {
        const string sql = "CREATE TABLE dbo.t (id INT NOT NULL, CONSTRAINT pk PRIMARY KEY NONCLUSTERED (id) NOT ENFORCED);";
        var unit = Parser.TSQL.FabricWarehouse.Api.ParseScript(sql);
        var binder = new Parser.TSQL.FabricWarehouse.Binding.FabricWarehouseBinder();

        Assert.True(binder.Bind(unit));
        // The constraint's name and its key column are bound: nothing is left unresolved.
        Assert.Empty(binder.GetUnresolvedReferences(unit.Statements.Cast<IStatement>().ToArray())
            .Select(u => (u.Reference.ToString(), sql.Substring(u.Range.Offset, u.Range.Length))));
    }

    [Fact]
    public void FabricWarehouseBinder_detects_the_warehouse_restrictions_of_a_script()
    {
        const string sql = "CREATE TABLE dbo.t (id INT NOT NULL, name NVARCHAR(20)) WITH (DISTRIBUTION = HASH(id));\n"
                         + "SELECT CAST(id AS MONEY) FROM other.dbo.t;\n"
                         + "SELECT id INTO #tmp FROM dbo.t;";
        var unit = (Parser.TSQL.FabricWarehouse.Ast.CompilationUnit)Parser.TSQL.FabricWarehouse.Api.ParseScript(sql);

        var restrictions = Parser.TSQL.FabricWarehouse.Binding.FabricWarehouseBinder.DetectRestrictions(unit);

        // Each finding names its kind and the text it covers; a column or cast type outside the warehouse's
        // types carries the suggestion kept for that type (the texts are hidden strings).
        Assert.Equal(
            [(RestrictionKind.UnsupportedColumnType, "name NVARCHAR(20)"),
             (RestrictionKind.SynapseLeftover, "DISTRIBUTION = HASH(id)"),
             (RestrictionKind.UnsupportedCastTarget, "MONEY"),
             (RestrictionKind.CrossDatabaseReference, "other.dbo.t"),
             (RestrictionKind.TempTable, "#tmp")],
            restrictions.Select(r => (r.Kind, sql.Substring(r.Range.Offset, r.Range.Length))));
        Assert.NotNull(restrictions[0].Suggestion);
        Assert.NotEqual(restrictions[0].Suggestion, restrictions[2].Suggestion);
    }

    [Fact]
    public void RefactorToSynapse_edits_only_the_query_hints_synapse_lacks()
    {
        const string sql = "CREATE PROCEDURE dbo.p AS BEGIN SELECT id FROM dbo.orders WHERE id > 1 OPTION (MAXDOP 1); SELECT id FROM dbo.orders OPTION (HASH JOIN) END;";
        var ddl = Parser.TSQL.SqlServer.Transformation.RefactorToSynapse.Transform(sql, new Parser.TSQL.SqlServer.Binding.SqlServerBinder());
        // Synapse keeps HASH JOIN but not MAXDOP: only the MAXDOP clause is wrapped (the wrapping words are
        // hidden strings, so the test checks where the edit lands: the text around the clause stays as written).
        const string dropped = "OPTION (MAXDOP 1)";
        var at = sql.IndexOf(dropped);
        Assert.NotEqual(sql, ddl);
        Assert.StartsWith(sql[..at], ddl);
        Assert.EndsWith(sql[(at + dropped.Length)..], ddl);
        Assert.Contains(dropped, ddl);
    }

    [Fact]
    public void RefactorToFabricWarehouse_caps_row_counts_and_rewrites_unicode_columns_of_a_sql_server_script()
    {
        const string table = "CREATE TABLE dbo.t (id INT NOT NULL, name NVARCHAR(20));";
        const string proc = "CREATE PROCEDURE dbo.p AS BEGIN SET ROWCOUNT 5; SELECT TOP 10 id FROM dbo.t; SELECT id FROM dbo.t; END;";
        var ddl = Parser.TSQL.FabricWarehouse.Transformation.RefactorToFabricWarehouse.Transform(table + "\n" + proc);

        // The inserted keywords and comment marks are hidden strings, so the test checks where the edits land.
        var lines = ddl.Split('\n').Select(l => l.TrimEnd('\r')).Where(l => l.Trim().Length > 0).ToArray();
        Assert.Equal(2, lines.Length);
        // NVARCHAR(20) gets a type of twice the length put before it; the other column stays as written.
        const string head = "CREATE TABLE dbo.t (id INT NOT NULL, name ";
        Assert.StartsWith(head, lines[0]);
        Assert.Contains("40", lines[0][head.Length..lines[0].IndexOf("NVARCHAR(20)")]);
        // SET ROWCOUNT 5 is set aside (its text kept between inserted marks), the TOP 10 of the next SELECT
        // becomes TOP 5 (10 kept after it) and the SELECT with no TOP gets a limit inserted after SELECT.
        var body = lines[1];
        const string begin = "CREATE PROCEDURE dbo.p AS BEGIN ";
        Assert.StartsWith(begin, body);
        var set = body.IndexOf("SET ROWCOUNT 5;");
        var top = body.IndexOf(" SELECT TOP 5");
        Assert.True(set > begin.Length && top > set + "SET ROWCOUNT 5;".Length);
        var ten = body.IndexOf("10", top);
        var first = body.IndexOf(" id FROM dbo.t; SELECT", top);
        Assert.True(ten > top && ten < first);
        const string tail = " id FROM dbo.t; END;";
        Assert.EndsWith(tail, body);
        var second = body.LastIndexOf("SELECT") + "SELECT".Length;
        Assert.True(body.Length - tail.Length > second);
    }

    // A CTE with a column list exposes those columns only, not its query's too
    [Fact]
    public void FabricWarehouseBinder_gives_a_cte_with_a_column_list_only_the_listed_columns()
    {
        const string sql = "CREATE TABLE dbo.t (a INT, b INT);\nWITH c (x, y) AS (SELECT a, b FROM dbo.t) SELECT x, y, a FROM c;";
        var unit = Parser.TSQL.FabricWarehouse.Api.ParseScript(sql);
        var binder = new Parser.TSQL.FabricWarehouse.Binding.FabricWarehouseBinder();

        Assert.True(binder.Bind(unit));
        Assert.Equal(["a"], binder.GetUnresolvedReferences(unit.Statements.Cast<IStatement>().ToArray())
            .Select(u => sql.Substring(u.Range.Offset, u.Range.Length)));
    }

    // a name qualified with a linked database is looked up there, whatever the case of its name
    [Fact]
    public void SqlServerBinder_resolves_a_table_of_a_linked_database_named_in_mixed_case()
    {
        var sales = new Parser.TSQL.SqlServer.Binding.SqlServerContextManager(Parser.TSQL.SqlServer.Binding.SqlServerBinder.SharedMasterContext);
        sales.SetDatabaseName("Sales");
        Assert.True(new Parser.TSQL.SqlServer.Binding.SqlServerBinder(sales).Bind(Parser.TSQL.SqlServer.Api.ParseScript("CREATE TABLE dbo.orders (id INT);")));
        var context = new Parser.TSQL.SqlServer.Binding.SqlServerContextManager(Parser.TSQL.SqlServer.Binding.SqlServerBinder.SharedMasterContext);
        context.Link(sales);
        var unit = Parser.TSQL.SqlServer.Api.ParseScript("SELECT id FROM Sales.dbo.orders;");
        var binder = new Parser.TSQL.SqlServer.Binding.SqlServerBinder(context);

        Assert.True(binder.Bind(unit));
        Assert.Empty(binder.GetUnresolvedReferences(unit.Statements.Cast<IStatement>().ToArray()));
    }
}
