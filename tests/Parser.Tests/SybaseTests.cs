using System.Linq;
using Parser.Base;
using Parser.TSQL.Base;
using Xunit;

namespace Parser.Tests;

// The Sybase dialect: TSqlLexer + AlterStatementParser3 (issue 7).
public class SybaseTests
{
    [Fact]
    public void ParseScript_gives_a_create_table_with_its_columns_types_and_constraints()
    {
        var unit = Parser.TSQL.Sybase.Api.ParseScript(
            "CREATE TABLE dbo.orders (\n"
            + "  id INT NOT NULL PRIMARY KEY,\n"
            + "  name VARCHAR(20) NULL,\n"
            + "  qty INT CHECK (qty > 0)\n"
            + ")");

        var table = Assert.IsType<CreateTableStatement4>(Assert.Single(unit.Statements));
        Assert.Equal(("dbo", "orders"), (table.Name.SchemaIdentifier.Name, table.Name.ObjectIdentifier.Name));
        var columns = table.GetColumnDefinitions();
        Assert.Equal(["id", "name", "qty"], columns.Select(c => c.Name.Name));
        Assert.Equal([DataType.Int, DataType.Varchar, DataType.Int], columns.Select(c => c.DataType.GetDataType()));
        Assert.Equal([NullabilityType.NotNull, NullabilityType.Null, NullabilityType.NotSpecified], columns.Select(c => c.GetNullability()));
        Assert.Equal("20", columns[1].DataType.FirstChild.GetName());
        Assert.Equal(ColumnConstraintType.PrimaryKey, Assert.Single(columns[0].Options).GetConstraintType());
        Assert.Equal(ColumnConstraintType.Check, Assert.Single(columns[2].Options).GetConstraintType());

        var key = Assert.Single(table.GetMetadata());
        Assert.Equal(Meta.Model.ConstraintType.PrimaryKey, key.Type);
        Assert.Equal(["id"], key.PrimaryKeyColumns.Select(c => c.ToString()));
    }

    [Fact]
    public void ParseScript_gives_a_select_with_a_join_and_an_insert_with_a_column_list()
    {
        var unit = Parser.TSQL.Sybase.Api.ParseScript(
            "SELECT a.id, COUNT(*) FROM dbo.t1 a JOIN t2 b ON a.id = b.id WHERE a.id > 1\n"
            + "GO\n"
            + "INSERT INTO t1 (id, name) VALUES (1, 'x')");

        Assert.Equal(2, unit.Statements.Count(s => s is SelectStatement or InsertStatement));
        var select = Assert.IsType<SelectStatement>(unit.Statements[0]);
        var query = select.SelectClause.Body.Query;
        var items = query.SelectClause.Nodes.Cast<AssignmentNode2>().Select(n => n.Value).ToList();
        var column = Assert.IsType<FullyQualifiedNameNode>(items[0]);
        Assert.Equal(("a", "id"), (column.SchemaIdentifier.Name, column.ObjectIdentifier.Name));
        var count = Assert.IsType<QueryOptionsNode>(items[1]);
        Assert.Equal("COUNT", count.Name.ObjectIdentifier.Name);
        Assert.IsType<SimpleNode>(Assert.Single(count.Options).Operand);

        var join = Assert.Single(query.GroupByClause.TableSources).JoinedTable;
        var left = Assert.IsType<NamedObjectReference>(join.Left.TableReference);
        var right = Assert.IsType<NamedObjectReference>(join.Right.TableReference);
        Assert.Equal(("t1", "a"), (left.Name.ObjectIdentifier.Name, left.Alias.Name));
        Assert.Equal(("t2", "b"), (right.Name.ObjectIdentifier.Name, right.Alias.Name));
        Assert.Equal(OperatorType.Equality, Assert.IsType<BinaryExpression2>(join.Target).GetOperatorType());
        Assert.Equal(OperatorType.GreaterThan, Assert.IsType<BinaryExpression2>(query.HavingClause.Expression).GetOperatorType());

        var insert = Assert.IsType<InsertStatement>(unit.Statements.Last());
        Assert.Equal("t1", insert.TableName.ObjectIdentifier.Name);
        Assert.Equal(["id", "name"], insert.Columns.Select(c => c.ObjectIdentifier.Name));
        var row = Assert.Single(insert.Values);
        Assert.IsType<NumericLiteral>(row.Entries[0]);
        Assert.IsType<QuotedStringLiteral>(row.Entries[1]);
    }

    [Fact]
    public void ParseScript_of_a_malformed_script_gives_the_parser_error()
    {
        Assert.Throws<TranspilationException>(() => Parser.TSQL.Sybase.Api.ParseScript("CREATE TABLE t (id INT,, x)"));

        var result = Parser.TSQL.Sybase.Api.ParseScript("SELECT 1 SELECT FROM WHERE", out _, out var unit);
        Assert.True(result.Failed);
        Assert.NotEmpty(unit.SyntaxErrors);
        Assert.IsType<SelectStatement>(unit.Statements[0]);
    }

    [Fact]
    public void AsOmni_gives_the_omni_statements_of_a_parsed_script()
    {
        var unit = Parser.TSQL.Sybase.Api.ParseScript(
            "CREATE TABLE t (id INT NOT NULL PRIMARY KEY, name VARCHAR(20))\nGO\nSELECT id FROM t WHERE name = 'a'");

        var omni = Parser.TSQL.Sybase.Api.AsOmni(unit.Statements.OfType<Parser.TSQL.Base.Ast.Statement>()
            .Where(s => s is CreateTableStatement4 or SelectStatement));

        var table = Assert.IsType<Parser.Omni.Ast.CreateTable>(omni[0]);
        Assert.Equal(["id", "name"], table.Items.Select(i => i.Column.Name.Name));
        Assert.IsType<Parser.Omni.Ast.Select>(omni[1]);
    }

    [Fact]
    public void Transaction_cursor_and_block_statements_parse_as_their_nodes()
    {
        var unit = Parser.TSQL.Sybase.Api.ParseScript(
            "BEGIN TRAN t1\n"
            + "DECLARE c1 CURSOR FOR SELECT id FROM t1\n"
            + "OPEN c1\n"
            + "IF @x > 1 BEGIN FETCH c1 INTO @id END ELSE SELECT CASE WHEN id > 1 THEN 'a' ELSE 'b' END FROM t1\n"
            + "DEALLOCATE c1\n"
            + "COMMIT TRAN");

        Assert.Equal("t1", Assert.IsType<SimpleName>(Assert.IsType<PrintStatement>(unit.Statements[0]).Expression).Name);
        Assert.Equal("c1", Assert.IsType<SimpleName>(Assert.IsType<NegatableStatement>(unit.Statements[2]).Body).Name);
        var ifElse = Assert.IsType<IfElseStatement>(unit.Statements[3]);
        Assert.IsType<FetchStatement>(Assert.Single(Assert.IsType<StatementBlock3>(ifElse.ThenStatement).Statements));
        Assert.Equal("c1", Assert.IsType<ComparisonStatement>(unit.Statements[4]).Left.Name);
        Assert.Equal(6, unit.Statements.Count);
    }

    [Fact]
    public void SybaseBinder_lists_the_unresolved_columns_and_tables_of_a_script()
    {
        const string sql = "CREATE TABLE dbo.orders (id INT NOT NULL, amount DECIMAL(10, 2))\n"
                         + "GO\n"
                         + "SELECT o.id, o.amount, discount FROM dbo.orders o WHERE o.id > 1\n"
                         + "GO\n"
                         + "UPDATE dbo.orders SET amount = 0 WHERE id = 2\n"
                         + "GO\n"
                         + "SELECT x FROM dbo.missing_table";
        var unit = Parser.TSQL.Sybase.Api.ParseScript(sql);
        var binder = new Parser.TSQL.Sybase.Binding.SybaseBinder();

        Assert.True(binder.Bind(unit));
        Assert.Equal(0, binder.SuppressedBindFailures);
        var unresolved = binder.GetUnresolvedReferences(unit.Statements.Cast<Parser.Base.Interfaces.Ast.IStatement>().ToArray());

        // The declared table's columns (qualified, bare and in UPDATE) resolve; the unknown column,
        // the unknown table and the column read from it do not.
        Assert.Equal(
            [("discount", Parser.Base.Binding.InvalidReferenceType.Column, "discount"),
             ("missing_table.x", Parser.Base.Binding.InvalidReferenceType.Column, "x"),
             ("dbo.missing_table", Parser.Base.Binding.InvalidReferenceType.Object, "dbo.missing_table")],
            unresolved.Select(u => (u.Reference.ToString(), u.Type, sql.Substring(u.Range.Offset, u.Range.Length))));
    }
}
