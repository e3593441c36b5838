/*
 * Tests that send Teradata and SQL Server scripts through the Omni tree and back. Parsed
 * statements become Omni through AsOmniStatement, AsOmniCompilationUnit or the SQL Server AsOmni.
 * AstConverter, Transform and the SQL Server, Sybase and FabricWarehouse FromOmni entry points
 * then turn Omni into dialect nodes. Assertions check the node types that come out, the names and
 * literals they carry, or the text StringOutput prints. Dump lets two trees be compared by content
 * without structural equality. A few tests build Omni nodes by hand on TextRange.Empty and pass
 * them to the converters directly.
 */
using System;
using System.Linq;
using Parser.Base;
using Xunit;

namespace Parser.Tests;

/// <summary>
/// T-SQL to and from Omni through AstConverter, on Omni trees that the Teradata front end builds.
/// </summary>
public class TranslationTests
{
    /// <summary>
    /// Writes every node that GetAllChildrenRecursivelyOfType yields, in that order, and joins them
    /// with spaces. An Identifier becomes "id:" plus its name, a ConstantExpression becomes "lit:"
    /// plus its text, and any other node becomes its type name, so an identifier a gives "id:a".
    /// Two equal dumps mean the same sequence of node kinds, names and literal texts.
    /// </summary>
    private static string Dump(AstNode node) => string.Join(" ", node.GetAllChildrenRecursivelyOfType<AstNode>().Select(n => n switch
    {
        Parser.Omni.Ast.Identifier i => "id:" + i.Name,
        Parser.Omni.Ast.ConstantExpression c => "lit:" + c.ValueText,
        _ => n.GetType().Name,
    }));

    [Fact]
    public void A_select_with_a_join_and_an_insert_go_to_TSql_and_back_to_the_same_Omni_tree()
    {
        // The newline-separated pair yields a select and an insert, in that order, which the type
        // checks below rely on.
        const string sql = "SELECT a.id, b.name FROM db1.t1 a INNER JOIN db1.t2 b ON a.id = b.id WHERE a.id > 1;\n"
                         + "INSERT INTO db1.t1 (id, name) VALUES (1, 'x');";
        var unit = Parser.Teradata.Api.ParseScript(sql);
        var converter = new AstConverter();

        // Each parsed statement is cast to the Teradata Statement type before conversion. The
        // array keeps script order, so index 0 is the select.
        var omni = unit.Statements.Cast<Parser.Teradata.Ast.Statement>().Select(s => s.AsOmniStatement()).ToArray();
        // ConvertStatement returns a collection per Omni statement; the next line requires it to
        // hold exactly one node.
        var tsql = omni.Select(converter.ConvertStatement).ToArray();
        // Assert.Single fails if a statement became zero or several T-SQL nodes, so each Omni
        // statement maps to one back-converted node.
        var back = tsql.Select(t => converter.ConvertStatement2(Assert.Single(t))).ToArray();

        Assert.Equal(new[] { typeof(SelectStatement), typeof(InsertStatement) }, tsql.Select(t => t[0].GetType()).ToArray());
        // The null-forgiving operators here and below assert that ConvertStatement2 produced a
        // node for both statements.
        Assert.Equal(new[] { typeof(Parser.Omni.Ast.Select), typeof(Parser.Omni.Ast.Insert) }, back.Select(b => b!.GetType()).ToArray());
        // The INNER JOIN must survive the round trip as a QualifiedJoin node in the select.
        Assert.Contains("QualifiedJoin", Dump(back[0]!));
        // Assert.Equal on two sequences compares element by element, so statement count, order and
        // every dumped token must match.
        Assert.Equal(omni.Select(o => Dump(o!)), back.Select(b => Dump(b!)));
    }

    [Fact]
    public void The_base_converter_refuses_a_create_table_which_only_the_dialect_converters_translate()
    {
        var unit = Parser.Teradata.Api.ParseScript("CREATE TABLE db1.t1 (id INTEGER NOT NULL, name VARCHAR(20));");
        // Assert.Single requires the script to parse into exactly one statement before it is cast
        // and converted.
        var omni = ((Parser.Teradata.Ast.Statement)Assert.Single(unit.Statements)).AsOmniStatement();

        // The base converter must throw rather than return nodes for a create table.
        Assert.Throws<TranspilationNotImplementedException>(() => new AstConverter().ConvertStatement(omni));
    }

    // an Omni ALTER COLUMN ... NOT NULL and ... NULL stay apart in the base converter's T-SQL nodes
    [Fact]
    public void The_base_converter_keeps_not_null_apart_from_null_in_an_alter_column()
    {
        // Builds a nullability item for column c; notNull true stands for NOT NULL and false for
        // NULL.
        Parser.Omni.Ast.AlterTableItem Nullability(bool notNull) => new(TextRange.Empty)
        {
            Type = Parser.Omni.AlterTableItemType.AlterColumnNullability,
            ColumnName = new Parser.Omni.Ast.Identifier(TextRange.Empty) { Name = "c" },
            NotNull = notNull,
        };
        // The NOT NULL item comes first and the NULL item second, which fixes the order the
        // assertion expects.
        var omni = new Parser.Omni.Ast.AlterTable(TextRange.Empty)
        {
            TableName = new Parser.Omni.Ast.FullName(TextRange.Empty) { Obj = new Parser.Omni.Ast.Identifier(TextRange.Empty) { Name = "t" } },
            Items = [Nullability(true), Nullability(false)],
        };

        // ConvertAlterTable returns one statement per item here, two in all, in item order.
        var statements = new AstConverter().ConvertAlterTable(omni);

        // Each statement must hold exactly one ColumnConstraint3 in Storage.Defaults, and its
        // GetClustered value carries the nullability: true for the NOT NULL item, false for the
        // NULL one.
        Assert.Equal([true, false], statements.Select(s => Assert.IsType<ColumnConstraint3>(Assert.Single(s.Storage.Defaults)).GetClustered()));
    }

    [Fact]
    public void Transform_moves_the_key_constraints_of_a_create_table_into_alter_table_statements()
    {
        // Two named table constraints follow the column list, giving one primary key and one
        // unique constraint to move.
        var unit = Parser.Teradata.Api.ParseScript(
            "CREATE TABLE db1.t1 (id INTEGER NOT NULL, code VARCHAR(10), CONSTRAINT pk1 PRIMARY KEY (id), CONSTRAINT uq1 UNIQUE (code));");
        var omni = ((Parser.Teradata.Ast.Statement)Assert.Single(unit.Statements)).AsOmniStatement();

        // Result index 0 is the create table; every later entry is read as an alter table.
        var result = Parser.Omni.Transformations.Transform.TransformStatement(omni);

        var table = Assert.IsType<Parser.Omni.Ast.CreateTable>(result[0]);
        // After the move, only column items remain in the create table.
        Assert.All(table.Items, i => Assert.Equal(Parser.Omni.CreateTableItemType.Column, i.Type));
        // Cast throws if any later statement is not an AlterTable. Each one's first item carries
        // one constraint: pk1 as primary key, then uq1 as unique, in declaration order.
        Assert.Equal(
            new[] { (Parser.Omni.TableConstraintType.PrimaryKey, "pk1"), (Parser.Omni.TableConstraintType.Unique, "uq1") },
            result.Skip(1).Cast<Parser.Omni.Ast.AlterTable>().Select(a => (a.Items[0].Constraint.Type, a.Items[0].Constraint.Name!.Name)).ToArray());
        // Each alter table names the table in its qualified form, db1.t1.
        Assert.All(result.Skip(1).Cast<Parser.Omni.Ast.AlterTable>(), a => Assert.Equal("db1.t1", a.TableName.AsString));
    }

    [Fact]
    public void The_warehouse_printer_writes_back_a_script_translated_from_Omni()
    {
        // Keywords and separators come from the hidden-string accessors, so the check is on the
        // names and values the statements carry, in statement order.
        var unit = (Parser.Teradata.Ast.CompilationUnit)Parser.Teradata.Api.ParseScript(
            "SELECT a.id FROM db1.t1 a INNER JOIN db1.t2 b ON a.id = b.id;\nINSERT INTO db1.t3 (id, name) VALUES (1, 'x');");
        // FromOmni is called on a fresh empty warehouse unit; the null-forgiving operator asserts
        // it returned a unit.
        var warehouse = new Parser.TSQL.FabricWarehouse.Ast.CompilationUnit(TextRange.Empty).FromOmni(unit.AsOmniCompilationUnit())!;

        var text = new Parser.TSQL.FabricWarehouse.StringOutput().Script(warehouse.Statements.Cast<AstNode>());

        Assert.Equal(2, warehouse.Statements.Count);
        // Finds the first position of each table name and of the quoted literal, so 'x' must print
        // with its quotes.
        var positions = new[] { "t1", "t2", "t3", "'x'" }.Select(s => text.IndexOf(s, StringComparison.Ordinal)).ToArray();
        Assert.DoesNotContain(-1, positions);
        // Ascending positions mean t1 and t2 from the select print before t3 and 'x' from the
        // insert.
        Assert.Equal(positions.OrderBy(p => p), positions);
    }

    [Fact]
    public void A_Teradata_update_of_a_decimal_value_goes_through_Omni_to_SQL_Server()
    {
        // Decimal values appear both in an assignment and in a comparison.
        var unit = (Parser.Teradata.Ast.CompilationUnit)Parser.Teradata.Api.ParseScript(
            "UPDATE db1.items SET price = 12.5 WHERE id = 1;\nDELETE FROM db1.items WHERE price > 99.95;");

        var back = Parser.TSQL.SqlServer.Api.FromOmni(unit.AsOmniCompilationUnit().Statements.Cast<Parser.Omni.Ast.Statement>());

        Assert.Equal(2, back.Statements.Count);
        var text = new Parser.TSQL.SqlServer.StringOutput().Script(back.Statements.Cast<AstNode>());
        // The decimals must print with the same digits, in both the update and the delete.
        Assert.Contains("12.5", text);
        Assert.Contains("99.95", text);
    }

    [Fact]
    public void A_Teradata_column_default_goes_through_Omni_to_a_SQL_Server_default()
    {
        var unit = (Parser.Teradata.Ast.CompilationUnit)Parser.Teradata.Api.ParseScript(
            "CREATE TABLE db1.items (id INTEGER NOT NULL, qty INTEGER DEFAULT 0);\nINSERT INTO db1.items (id) VALUES (1);");

        var back = Parser.TSQL.SqlServer.Api.FromOmni(unit.AsOmniCompilationUnit().Statements.Cast<Parser.Omni.Ast.Statement>());

        // Statements[0] must be the create table as a CreateTableStatement7, and column index 1 is
        // qty.
        var qty = Assert.IsType<CreateTableStatement7>(back.Statements[0]).GetColumns()[1];
        var option = Assert.Single(qty.Options);
        // qty's only option must be a Default constraint.
        Assert.Equal(Parser.TSQL.Base.ColumnConstraintType.Default, option.GetConstraintType());
        // The default's referenced option must be the numeric literal 0.
        Assert.Equal("0", Assert.IsType<NumericLiteral>(option.Reference.Option).GetName());
    }

    // a select item's alias, with or without AS, reaches the SQL Server select list
    [Fact]
    public void Select_item_aliases_go_through_Omni_to_SQL_Server()
    {
        var unit = (Parser.Teradata.Ast.CompilationUnit)Parser.Teradata.Api.ParseScript("SELECT a AS x, b y FROM t;");

        var back = Parser.TSQL.SqlServer.Api.FromOmni(unit.AsOmniCompilationUnit().Statements.Cast<Parser.Omni.Ast.Statement>());

        // A select item lacking a target yields null and fails the comparison, so both aliases
        // must be set: the AS form and the bare form.
        Assert.Equal(["x", "y"], Helper.FindNodes<AssignmentNode2>(Assert.Single(back.Statements)).Select(n => n.Target?.Name));
    }

    // IN (subquery) and EXISTS (subquery) go through Omni to SQL Server with their query
    [Fact]
    public void Subquery_predicates_go_through_Omni_to_SQL_Server()
    {
        var unit = (Parser.Teradata.Ast.CompilationUnit)Parser.Teradata.Api.ParseScript(
            "SELECT a FROM t WHERE a IN (SELECT id FROM u);\nSELECT a FROM t WHERE EXISTS (SELECT 1 FROM u WHERE u.id = t.id);");

        var back = Parser.TSQL.SqlServer.Api.FromOmni(unit.AsOmniCompilationUnit().Statements.Cast<Parser.Omni.Ast.Statement>());

        // The IN predicate becomes exactly one NegatableConditionNode whose Operator is set.
        Assert.NotNull(Assert.Single(Helper.FindNodes<NegatableConditionNode>(back.Statements[0])).Operator);
        // The EXISTS predicate becomes exactly one WrappedNode2.
        Assert.Single(Helper.FindNodes<WrappedNode2>(back.Statements[1]));
        // Each statement has two query specifications: the outer query and its subquery.
        Assert.All(back.Statements, s => Assert.Equal(2, Helper.FindNodes<Parser.TSQL.Base.Ast.QuerySpecification>(s).Length));
    }

    // a searched CASE goes through Omni to SQL Server with its condition and results
    [Fact]
    public void A_Teradata_searched_case_goes_through_Omni_to_SQL_Server()
    {
        var unit = (Parser.Teradata.Ast.CompilationUnit)Parser.Teradata.Api.ParseScript(
            "SELECT CASE WHEN a > 1 THEN 'x' ELSE 'y' END AS c FROM t;");

        var back = Parser.TSQL.SqlServer.Api.FromOmni(unit.AsOmniCompilationUnit().Statements.Cast<Parser.Omni.Ast.Statement>());

        // The single select item must keep its alias c.
        var item = Assert.Single(Helper.FindNodes<AssignmentNode2>(Assert.Single(back.Statements)));
        Assert.Equal("c", item.Target?.Name);
        // The item's value must be a ClauseListNode4. FindNodes returns the ELSE result 'y' before
        // the THEN result 'x'.
        Assert.Equal(["'y'", "'x'"], Helper.FindNodes<QuotedStringLiteral>(Assert.IsType<ClauseListNode4>(item.Value)).Select(l => l.GetName()));
    }

    // NOT, before EXISTS (subquery) or a parenthesized comparison, goes through Omni to SQL Server
    [Fact]
    public void A_Teradata_not_goes_through_Omni_to_SQL_Server()
    {
        var unit = (Parser.Teradata.Ast.CompilationUnit)Parser.Teradata.Api.ParseScript(
            "SELECT a FROM t WHERE NOT EXISTS (SELECT 1 FROM u WHERE u.id = t.id);\nSELECT a FROM t WHERE NOT (a = 1);");

        var back = Parser.TSQL.SqlServer.Api.FromOmni(unit.AsOmniCompilationUnit().Statements.Cast<Parser.Omni.Ast.Statement>());

        // NOT EXISTS becomes one WrapperNode10 around a WrappedNode2, the same node the plain
        // EXISTS test expects.
        Assert.IsType<WrappedNode2>(Assert.Single(Helper.FindNodes<WrapperNode10>(back.Statements[0])).Inner5);
        // NOT (a = 1) becomes one WrapperNode10 holding exactly one simple name, a.
        Assert.Equal("a", Assert.Single(Helper.FindNodes<SimpleName>(Assert.Single(Helper.FindNodes<WrapperNode10>(back.Statements[1])))).Name);
    }

    // a simple CASE goes through Omni to SQL Server with its operand, values and results
    [Fact]
    public void A_Teradata_simple_case_goes_through_Omni_to_SQL_Server()
    {
        var unit = (Parser.Teradata.Ast.CompilationUnit)Parser.Teradata.Api.ParseScript("SELECT CASE a WHEN 1 THEN 'x' ELSE 'y' END FROM t;");

        var back = Parser.TSQL.SqlServer.Api.FromOmni(unit.AsOmniCompilationUnit().Statements.Cast<Parser.Omni.Ast.Statement>());

        var simple = Assert.Single(Helper.FindNodes<CaseExpression2>(Assert.Single(back.Statements)));
        // The CASE operand a is found in ElseExpression, as a FullyQualifiedNameNode.
        Assert.Equal("a", Assert.IsType<FullyQualifiedNameNode>(simple.ElseExpression).ObjectIdentifier.Name);
        // There is exactly one WHEN value, the numeric literal 1.
        Assert.Equal("1", Assert.IsType<NumericLiteral>(Assert.Single(simple.WhenExpressions)).GetName());
        // As in the searched case, the ELSE result 'y' is found before the THEN result 'x'.
        Assert.Equal(["'y'", "'x'"], Helper.FindNodes<QuotedStringLiteral>(simple).Select(l => l.GetName()));
    }

    // a scalar subquery, as a select item or a compared value, goes through Omni to SQL Server
    [Fact]
    public void A_Teradata_scalar_subquery_goes_through_Omni_to_SQL_Server()
    {
        var unit = (Parser.Teradata.Ast.CompilationUnit)Parser.Teradata.Api.ParseScript(
            "SELECT (SELECT MAX(id) FROM u) FROM t;\nSELECT a FROM t WHERE a = (SELECT MAX(id) FROM u);");

        var back = Parser.TSQL.SqlServer.Api.FromOmni(unit.AsOmniCompilationUnit().Statements.Cast<Parser.Omni.Ast.Statement>());

        // Counting two query specifications per statement shows the scalar subquery kept its own
        // query, as a select item and as a compared value.
        Assert.All(back.Statements, s => Assert.Equal(2, Helper.FindNodes<Parser.TSQL.Base.Ast.QuerySpecification>(s).Length));
    }

    // each variable of a DECLARE goes to Omni under the declaration, so a walk up from it finds it
    [Fact]
    public void The_variables_of_a_declare_go_to_Omni_under_their_declaration()
    {
        // Two variables in one DECLARE, only the first with an initializer.
        var unit = Parser.TSQL.SqlServer.Api.ParseScript("DECLARE @a INT = 1, @b INT;");

        var omni = Parser.TSQL.SqlServer.Api.AsOmni(unit.Statements.Cast<Parser.TSQL.Base.Ast.Statement>());

        var declaration = Assert.IsType<Parser.Omni.Ast.VariableDeclaration>(Assert.Single(omni));
        Assert.Equal(2, declaration.Items.Length);
        // FindParentOfType walks up from each item's Name to the declaration itself, so the parent
        // links must be set.
        Assert.All(declaration.Items, i => Assert.Same(declaration, i.Name.FindParentOfType<Parser.Omni.Ast.VariableDeclaration>()));
    }

    // a SQL Server statement translated to Omni and back prints as the parsed one
    [Theory]
    [InlineData("FETCH PRIOR FROM c INTO @a;")]
    [InlineData("EXEC @r = dbo.p 1;")]
    [InlineData("UPDATE a SET z = 1 FROM a, b WHERE a.x *= b.y;")]
    [InlineData("SET ROWCOUNT 10;")]
    [InlineData("SET NOCOUNT ON;")]
    [InlineData("SET TRANSACTION ISOLATION LEVEL SNAPSHOT;")]
    [InlineData("SET @x.m(1, 2);")]
    public void A_SQL_Server_statement_goes_through_Omni_and_back_as_it_was_written(string sql)
    {
        // Materialised once, the list is both converted and printed as the expected text.
        var statements = Parser.TSQL.SqlServer.Api.ParseScript(sql).Statements.Cast<Parser.TSQL.Base.Ast.Statement>().ToList();

        // The parsed statements go to Omni and straight back through the SQL Server entry points.
        var back = Parser.TSQL.SqlServer.Api.FromOmni(Parser.TSQL.SqlServer.Api.AsOmni(statements));

        // Equal printed text is the check; the cases cover a cursor fetch, an EXEC with a return
        // variable, an old-style outer join, several SET forms and a method call on a variable.
        Assert.Equal(new Parser.TSQL.SqlServer.StringOutput().Script(statements.Cast<AstNode>()),
            new Parser.TSQL.SqlServer.StringOutput().Script(back.Statements.Cast<AstNode>()));
    }

    // a grant on a securable class keeps its class through Omni and back
    [Fact]
    public void A_grant_on_a_securable_class_keeps_its_class_through_Omni_and_back()
    {
        var statements = Parser.TSQL.SqlServer.Api.ParseScript("GRANT SELECT ON SCHEMA::s TO u;").Statements.Cast<Parser.TSQL.Base.Ast.Statement>().ToList();

        var back = Parser.TSQL.SqlServer.Api.FromOmni(Parser.TSQL.SqlServer.Api.AsOmni(statements));

        // The Securable must still be set after the round trip, or the SCHEMA class would be lost.
        Assert.NotNull(Assert.IsType<PrivilegeStatement3>(Assert.Single(back.Statements)).Securable);
    }

    // an Omni full-text index, a kind the T-SQL trees lack, goes to SQL Server and Sybase as a
    // standard index on its columns
    [Fact]
    public void An_Omni_full_text_index_goes_to_SQL_Server_and_Sybase_as_a_standard_index()
    {
        Parser.Omni.Ast.Identifier Id(string name) => new(TextRange.Empty) { Name = name };
        // A full-text index on table t with one column group holding the column body.
        var index = new Parser.Omni.Ast.CreateIndex(TextRange.Empty)
        {
            Type = Parser.Omni.IndexType.FullText,
            Name = Id("ix"),
            OnTable = new Parser.Omni.Ast.FullName(TextRange.Empty) { Obj = Id("t") },
            OnColumns = [new(TextRange.Empty) { Expressions = [new Parser.Omni.Ast.FullName(TextRange.Empty) { Obj = Id("body") }] }],
        };

        // SQL Server yields a single CreateIndexStatement4.
        var sqlServer = Assert.IsType<CreateIndexStatement4>(Assert.Single(Parser.TSQL.SqlServer.Api.FromOmni([index]).Statements));
        // Sybase yields a single IndexDefinition3.
        var sybase = Assert.IsType<IndexDefinition3>(Assert.Single(Parser.TSQL.Sybase.Api.FromOmni([index]).Statements));

        // The two node types expose the kind through different getters, and both must report
        // Standard.
        Assert.Equal([Parser.TSQL.Base.IndexType.Standard, Parser.TSQL.Base.IndexType.Standard], [sqlServer.GetIndexKind(), sybase.GetIndexType()]);
    }
}
