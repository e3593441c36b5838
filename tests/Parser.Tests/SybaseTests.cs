/*
 * Checks that the dialect's Api turns script text into the expected tree. Most tests pass a script
 * to ParseScript and walk the returned unit's Statements down to typed nodes, checking names, data
 * types, operators and counts. Each GO takes an entry of its own in Statements, as the counts
 * show, so a statement after one separator sits two indexes later and the tests index 0, 2, 4.
 * Other tests send parsed statements through AsOmni into the Omni tree and back with FromOmni,
 * comparing nodes and StringOutput text. The binder tests build a new SybaseBinder, call Bind,
 * then GetUnresolvedReferences to list names that match no declared table or column.
 */
using System.Linq;
using Parser.Base;
using Parser.TSQL.Base;
using Xunit;

namespace Parser.Tests;

// The Sybase dialect: TSqlLexer + AlterStatementParser3.
public class SybaseTests
{
    /// <summary>
    /// A single CREATE TABLE whose three columns cover explicit NOT NULL, explicit NULL and no
    /// nullability clause, plus one column-level key and one check.
    /// </summary>
    [Fact]
    public void ParseScript_gives_a_create_table_with_its_columns_types_and_constraints()
    {
        var unit = Parser.TSQL.Sybase.Api.ParseScript(
            "CREATE TABLE dbo.orders (\n"
            + "  id INT NOT NULL PRIMARY KEY,\n"
            + "  name VARCHAR(20) NULL,\n"
            + "  qty INT CHECK (qty > 0)\n"
            + ")");

        // Assert.Single fails unless the script gives exactly one statement; with no GO the whole
        // text is one entry.
        var table = Assert.IsType<CreateTableStatement4>(Assert.Single(unit.Statements));
        Assert.Equal(("dbo", "orders"), (table.Name.SchemaIdentifier.Name, table.Name.ObjectIdentifier.Name));
        var columns = table.GetColumnDefinitions();
        Assert.Equal(["id", "name", "qty"], columns.Select(c => c.Name.Name));
        Assert.Equal([DataType.Int, DataType.Varchar, DataType.Int], columns.Select(c => c.DataType.GetDataType()));
        // qty has no NULL or NOT NULL clause, so it reads NotSpecified rather than either explicit
        // value; its CHECK does not count as a nullability clause.
        Assert.Equal([NullabilityType.NotNull, NullabilityType.Null, NullabilityType.NotSpecified], columns.Select(c => c.GetNullability()));
        // The 20 of VARCHAR(20) is read as the data type node's first child, compared as text
        // rather than as a number.
        Assert.Equal("20", columns[1].DataType.FirstChild.GetName());
        // Each constraint written on a column lands in that column's Options, one entry per
        // constraint here.
        Assert.Equal(ColumnConstraintType.PrimaryKey, Assert.Single(columns[0].Options).GetConstraintType());
        Assert.Equal(ColumnConstraintType.Check, Assert.Single(columns[2].Options).GetConstraintType());

        // GetMetadata gives one entry for this table, the PRIMARY KEY on id; the CHECK on qty adds
        // no entry, or Single would fail.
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

        // The filter counts only the SELECT and the INSERT, so the GO entry between them does not
        // change the total of 2.
        Assert.Equal(2, unit.Statements.Count(s => s is SelectStatement or InsertStatement));
        var select = Assert.IsType<SelectStatement>(unit.Statements[0]);
        var query = select.SelectClause.Body.Query;
        // Each select-list item is an AssignmentNode2 whose Value is the expression: a
        // FullyQualifiedNameNode for a.id and a QueryOptionsNode for COUNT(*).
        var items = query.SelectClause.Nodes.Cast<AssignmentNode2>().Select(n => n.Value).ToList();
        var column = Assert.IsType<FullyQualifiedNameNode>(items[0]);
        // The qualifier a lands in SchemaIdentifier, so a two-part column name is read like a
        // schema-qualified object name.
        Assert.Equal(("a", "id"), (column.SchemaIdentifier.Name, column.ObjectIdentifier.Name));
        var count = Assert.IsType<QueryOptionsNode>(items[1]);
        Assert.Equal("COUNT", count.Name.ObjectIdentifier.Name);
        // COUNT(*) carries exactly one option, the star, held as a SimpleNode operand.
        Assert.IsType<SimpleNode>(Assert.Single(count.Options).Operand);

        // The FROM clause is read from GroupByClause.TableSources; its one source carries the
        // JoinedTable, with Left, Right and the ON condition in Target.
        var join = Assert.Single(query.GroupByClause.TableSources).JoinedTable;
        var left = Assert.IsType<NamedObjectReference>(join.Left.TableReference);
        var right = Assert.IsType<NamedObjectReference>(join.Right.TableReference);
        Assert.Equal(("t1", "a"), (left.Name.ObjectIdentifier.Name, left.Alias.Name));
        Assert.Equal(("t2", "b"), (right.Name.ObjectIdentifier.Name, right.Alias.Name));
        Assert.Equal(OperatorType.Equality, Assert.IsType<BinaryExpression2>(join.Target).GetOperatorType());
        // The WHERE condition a.id > 1 is found under HavingClause.Expression.
        Assert.Equal(OperatorType.GreaterThan, Assert.IsType<BinaryExpression2>(query.HavingClause.Expression).GetOperatorType());

        var insert = Assert.IsType<InsertStatement>(unit.Statements.Last());
        Assert.Equal("t1", insert.TableName.ObjectIdentifier.Name);
        Assert.Equal(["id", "name"], insert.Columns.Select(c => c.ObjectIdentifier.Name));
        // VALUES (1, 'x') is one row whose entries keep their literal kinds: numeric first, then
        // quoted string.
        var row = Assert.Single(insert.Values);
        Assert.IsType<NumericLiteral>(row.Entries[0]);
        Assert.IsType<QuotedStringLiteral>(row.Entries[1]);
    }

    [Fact]
    public void ParseScript_of_a_malformed_script_gives_the_parser_error()
    {
        // The overload without out parameters throws TranspilationException on a syntax error,
        // here the doubled comma in the column list.
        Assert.Throws<TranspilationException>(() => Parser.TSQL.Sybase.Api.ParseScript("CREATE TABLE t (id INT,, x)"));

        // The overload with out parameters does not throw. It reports failure through
        // result.Failed, fills SyntaxErrors and keeps what did parse, so the leading SELECT 1 is
        // still entry 0.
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

        // The filter drops the GO entry, so the two Omni results line up with the table and the
        // select as omni[0] and omni[1].
        var omni = Parser.TSQL.Sybase.Api.AsOmni(unit.Statements.OfType<Parser.TSQL.Base.Ast.Statement>()
            .Where(s => s is CreateTableStatement4 or SelectStatement));

        // The Omni CreateTable keeps the columns in source order in Items, each item holding its
        // Column.
        var table = Assert.IsType<Parser.Omni.Ast.CreateTable>(omni[0]);
        Assert.Equal(["id", "name"], table.Items.Select(i => i.Column.Name.Name));
        Assert.IsType<Parser.Omni.Ast.Select>(omni[1]);
    }

    [Fact]
    public void A_create_table_translated_to_Omni_and_back_keeps_its_nullability_constraints_and_default()
    {
        var statements = Parser.TSQL.Sybase.Api.ParseScript(
            "CREATE TABLE dbo.orders (id INT NOT NULL PRIMARY KEY, qty INT DEFAULT 0 NULL, code VARCHAR(10) CHECK (code <> ''))\n"
            + "GO\nSELECT id FROM dbo.orders WHERE qty > 1").Statements
            .OfType<Parser.TSQL.Base.Ast.Statement>().Where(s => s is CreateTableStatement4 or SelectStatement).ToList();

        // AsOmni followed by FromOmni gives a new unit with the statements in the same order, so
        // the table is again at index 0.
        var back = Parser.TSQL.Sybase.Api.FromOmni(Parser.TSQL.Sybase.Api.AsOmni(statements));

        var columns = Assert.IsType<CreateTableStatement4>(back.Statements[0]).GetColumnDefinitions();
        // Only the first two columns state nullability; DEFAULT 0 NULL still yields Null, so the
        // default does not displace the nullability.
        Assert.Equal([NullabilityType.NotNull, NullabilityType.Null], columns.Take(2).Select(c => c.GetNullability()));
        // Each column comes back with exactly one option, so the key, the default and the check
        // each survive as their own constraint kind.
        Assert.Equal([ColumnConstraintType.PrimaryKey, ColumnConstraintType.Default, ColumnConstraintType.Check],
            columns.Select(c => Assert.Single(c.Options).GetConstraintType()));
        // Printing both lists with StringOutput and comparing the text checks that the round trip
        // loses nothing the printer shows, the SELECT's WHERE included.
        Assert.Equal(new Parser.TSQL.Sybase.StringOutput().Script(statements.Cast<AstNode>()),
            new Parser.TSQL.Sybase.StringOutput().Script(back.Statements.Cast<AstNode>()));
    }

    [Fact]
    public void A_Teradata_create_table_with_a_column_default_goes_through_Omni_to_a_Sybase_default()
    {
        // Another dialect's parser reads this script; its CREATE MULTISET TABLE with a primary
        // index is turned into Omni statements, which FromOmni rebuilds as this dialect's nodes.
        var unit = (Parser.Teradata.Ast.CompilationUnit)Parser.Teradata.Api.ParseScript(
            "CREATE MULTISET TABLE shop.items (item_id INTEGER NOT NULL, price DECIMAL(9,2) DEFAULT 0) UNIQUE PRIMARY INDEX (item_id);");

        var back = Parser.TSQL.Sybase.Api.FromOmni(unit.AsOmniCompilationUnit().Statements.Cast<Parser.Omni.Ast.Statement>());

        // Index 1 is price, the second declared column; its DEFAULT 0 becomes the one option,
        // whose Reference.Option is the NumericLiteral 0.
        var price = Assert.IsType<CreateTableStatement4>(back.Statements[0]).GetColumnDefinitions()[1];
        var option = Assert.Single(price.Options);
        Assert.Equal(ColumnConstraintType.Default, option.GetConstraintType());
        Assert.Equal("0", Assert.IsType<NumericLiteral>(option.Reference.Option).GetName());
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

        // With no GO, each of the six lines is one entry: BEGIN TRAN at 0, DECLARE CURSOR at 1,
        // OPEN at 2, IF at 3, DEALLOCATE at 4, COMMIT at 5. The name t1 from BEGIN TRAN is read
        // into a PrintStatement's Expression.
        Assert.Equal("t1", Assert.IsType<SimpleName>(Assert.IsType<PrintStatement>(unit.Statements[0]).Expression).Name);
        // OPEN c1 gives a NegatableStatement whose Body is the cursor name.
        Assert.Equal("c1", Assert.IsType<SimpleName>(Assert.IsType<NegatableStatement>(unit.Statements[2]).Body).Name);
        var ifElse = Assert.IsType<IfElseStatement>(unit.Statements[3]);
        // The BEGIN ... END after IF becomes a StatementBlock3 holding only the FETCH; the ELSE
        // branch with its CASE adds no entries to the unit, as the count of 6 shows.
        Assert.IsType<FetchStatement>(Assert.Single(Assert.IsType<StatementBlock3>(ifElse.ThenStatement).Statements));
        // DEALLOCATE c1 gives a ComparisonStatement whose Left names the cursor.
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

        // Bind returns true even though names stay unresolved; those are listed afterwards instead
        // of counting as a bind failure, and no failure was suppressed.
        Assert.True(binder.Bind(unit));
        Assert.Equal(0, binder.SuppressedBindFailures);
        // Each result has a Range whose Offset and Length index into sql, so the substring is the
        // exact source text; for missing_table.x the reference prints with its table while the
        // source text is just x.
        var unresolved = binder.GetUnresolvedReferences(unit.Statements.Cast<Parser.Base.Interfaces.Ast.IStatement>().ToArray());

        // The declared table's columns (qualified, bare and in UPDATE) resolve; the unknown column,
        // the unknown table and the column read from it do not.
        Assert.Equal(
            [("discount", Parser.Base.Binding.InvalidReferenceType.Column, "discount"),
             ("missing_table.x", Parser.Base.Binding.InvalidReferenceType.Column, "x"),
             ("dbo.missing_table", Parser.Base.Binding.InvalidReferenceType.Object, "dbo.missing_table")],
            unresolved.Select(u => (u.Reference.ToString(), u.Type, sql.Substring(u.Range.Offset, u.Range.Length))));
    }

    [Fact]
    public void ParseScript_reads_a_merge_into_its_target_source_and_when_clauses()
    {
        var unit = Parser.TSQL.Sybase.Api.ParseScript(
            "MERGE INTO t1 AS d USING t2 s ON d.id = s.id\n"
            + "WHEN MATCHED AND s.q > 0 THEN UPDATE SET d.q = s.q, d.n += 1\n"
            + "WHEN NOT MATCHED THEN INSERT (id, q) VALUES (s.id, s.q)\n"
            + "WHEN NOT MATCHED BY SOURCE THEN DELETE\n"
            + "GO\n"
            + "SELECT 1");

        // Three entries, the MERGE, the GO and SELECT 1, so the last WHEN clause ends at GO and
        // does not take in the next statement.
        Assert.Equal(3, unit.Statements.Count);
        var merge = Assert.IsType<MergeStatement8>(unit.Statements[0]);
        // The target t1 is held in Source and its alias d in Subquery; the USING table t2 sits in
        // Predicate and the ON condition in Alias.
        Assert.Equal(("t1", "d"), (merge.Source.ObjectIdentifier.Name, merge.Subquery.Name));
        Assert.Equal("t2", Assert.IsType<NamedObjectReference>(merge.Predicate.TableReference).Name.ObjectIdentifier.Name);
        Assert.Equal(OperatorType.Equality, Assert.IsType<BinaryExpression2>(merge.Alias).GetOperatorType());
        // The three WHEN clauses map in order; a WHEN NOT MATCHED without BY reads as
        // NotMatchedByTarget.
        Assert.Equal([MergeMatchType.Matched, MergeMatchType.NotMatchedByTarget, MergeMatchType.NotMatchedBySource],
            merge.Actions.Select(a => a.GetMatchType()));

        var update = Assert.Single(merge.Actions[0].MatchedActions);
        // SET d.q = s.q is a plain assignment and d.n += 1 the addition form, so each SET item
        // keeps its own operator.
        Assert.Equal([AssignmentOperatorType.Assignment, AssignmentOperatorType.AdditionAssignment],
            update.Actions.Select(a => a.GetOperatorType()));
        // The INSERT of WHEN NOT MATCHED is read from Condition, with its column list (id, q) and
        // the two value entries.
        var insert = merge.Actions[1].Condition;
        Assert.Equal(["id", "q"], insert.Columns.Select(c => c.ObjectIdentifier.Name));
        Assert.Equal(2, insert.Actions.Count);
        Assert.Equal(MergeMatchedType.Delete, Assert.Single(merge.Actions[2].NotMatchedActions).GetMatchedType());

        // Over declared tables the binder resolves the merge's names through its target and source.
        const string bound = "CREATE TABLE t1 (id INT, q INT)\nGO\nCREATE TABLE t2 (id INT, q INT)\nGO\n"
                           + "MERGE t1 USING t2 s ON t1.id = s.id WHEN MATCHED THEN UPDATE SET t1.q = s.zz";
        var boundUnit = Parser.TSQL.Sybase.Api.ParseScript(bound);
        var binder = new Parser.TSQL.Sybase.Binding.SybaseBinder();
        // t2 declares only id and q, so s.zz is the one name left over, while t1.id, s.id and t1.q
        // all match.
        Assert.True(binder.Bind(boundUnit));
        Assert.Equal(["s.zz"], binder.GetUnresolvedReferences(boundUnit.Statements.Cast<Parser.Base.Interfaces.Ast.IStatement>().ToArray())
            .Select(u => u.Reference.ToString()));
    }

    [Fact]
    public void ParseScript_reads_a_create_trigger_with_its_table_events_and_body()
    {
        var unit = Parser.TSQL.Sybase.Api.ParseScript(
            "CREATE TRIGGER dbo.tr1 ON dbo.t1 FOR INSERT, UPDATE AS\n"
            + "  UPDATE t1 SET q = 0 WHERE id = 1\n"
            + "  SELECT 1\n"
            + "GO\n"
            + "CREATE TRIGGER tr2 ON t1 AFTER DELETE AS BEGIN SELECT 2 END");

        // The first trigger's body runs without BEGIN up to GO, giving two body statements; the
        // second trigger sits at index 2 after the GO entry.
        var trigger = Assert.IsType<CreateTriggerStatement>(unit.Statements[0]);
        Assert.Equal(("dbo", "tr1"), (trigger.Name.SchemaIdentifier.Name, trigger.Name.ObjectIdentifier.Name));
        Assert.Equal("t1", trigger.Owner.ObjectIdentifier.Name);
        Assert.Equal((TriggerOnType.Object, TriggerType.For), (trigger.GetTriggerOnType(), trigger.GetTriggerType()));
        // FOR INSERT, UPDATE gives TriggerType.For and one attribute per listed event, in source
        // order.
        Assert.Equal([TriggerEventType.Insert, TriggerEventType.Update], trigger.Attributes.Select(e => e.GetEventType()));
        Assert.Equal(2, trigger.BodyStatements.Count);
        Assert.IsType<UpdateStatement2>(trigger.BodyStatements[0]);

        // A body that is one BEGIN ... END block keeps the block's statements.
        var second = Assert.IsType<CreateTriggerStatement>(unit.Statements[2]);
        Assert.Equal(TriggerType.After, second.GetTriggerType());
        Assert.IsType<SelectStatement>(Assert.Single(second.BodyStatements));
    }

    [Fact]
    public void ParseScript_reads_a_create_and_an_alter_function_with_name_parameters_and_body()
    {
        var script = "CREATE FUNCTION dbo.f1 (@a INT, @b VARCHAR(10) = 'x') RETURNS INT AS BEGIN RETURN @a + 1 END\n"
            + "GO\n"
            + "ALTER FUNCTION f2 (@a INT) RETURNS TABLE AS RETURN (SELECT id FROM dbo.t1 WHERE id = @a)\n"
            + "GO\n"
            + "CREATE FUNCTION f3 RETURNS INT AS DECLARE @x INT SELECT @x = 1 RETURN @x";
        var unit = Parser.TSQL.Sybase.Api.ParseScript(script);

        var function = Assert.IsType<CreateFunctionStatement>(unit.Statements[0]);
        Assert.Equal(("dbo", "f1"), (function.FunctionName.SchemaIdentifier.Name, function.FunctionName.ObjectIdentifier.Name));
        // Parameter names keep their @ prefix in Target.Name, and the default 'x' on @b leaves the
        // listed names unchanged.
        Assert.Equal(["@a", "@b"], function.Parameters.Select(p => p.Target.Name));
        Assert.Equal((FunctionType.Block, DataType.Int), (function.GetFunctionType(), function.ReturnType.GetDataType()));
        // BEGIN RETURN @a + 1 END gives one body statement, a SingleExpressionStatement for the
        // RETURN.
        Assert.IsType<SingleExpressionStatement>(Assert.Single(function.FunctionOptions.Statements));
        var altered = Assert.IsType<CreateFunctionStatement2>(unit.Statements[2]);
        // For the ALTER form the name f2 is read from ReturnType, and RETURNS TABLE AS RETURN
        // (SELECT ...) gives FunctionType.Select instead of Block.
        Assert.Equal(("f2", FunctionType.Select), (altered.ReturnType.ObjectIdentifier.Name, altered.GetFunctionType()));
        Assert.NotNull(altered.Scope2);
        // With no parameter list and no BEGIN, the body's statements up to the batch end form the block.
        var bare = Assert.IsType<CreateFunctionStatement>(unit.Statements[4]);
        // Here the body is DECLARE @x, SELECT @x = 1 and RETURN @x, so the count is 3.
        Assert.Equal((FunctionType.Block, 3), (bare.GetFunctionType(), bare.FunctionOptions.Statements.Count));

        // The refactoring reads the function's declared name and prints it back.
        Assert.StartsWith("CREATE FUNCTION dbo.f1 (@a INT, @b VARCHAR(10) = 'x') RETURNS INT AS BEGIN RETURN @a + 1 END\nGO\n",
            Parser.TSQL.Sybase.Transformation.RefactorToFabricWarehouse.Transform(script));
    }

    [Fact]
    public void ParseScript_reads_a_create_type_from_a_base_type_and_as_a_table()
    {
        var unit = Parser.TSQL.Sybase.Api.ParseScript(
            "CREATE TYPE dbo.amount FROM DECIMAL(10, 2) NOT NULL\n"
            + "GO\n"
            + "CREATE TYPE rows AS TABLE (id INT NOT NULL, name VARCHAR(10))");

        // CREATE TYPE ... FROM parses to AlterColumnStatement, with the type name in NameNode and
        // the base type DECIMAL in Definition.
        var scalar = Assert.IsType<AlterColumnStatement>(unit.Statements[0]);
        Assert.Equal("amount", scalar.NameNode.ObjectIdentifier.Name);
        Assert.Equal((TypeType.BaseTypeDerivation, DataType.Decimal, true),
            (scalar.GetTypeKind(), scalar.Definition.GetDataType(), scalar.GetNullable()));

        // The table type at index 2 holds one attribute per column, so id and name give 2.
        var table = Assert.IsType<AlterColumnStatement>(unit.Statements[2]);
        Assert.Equal(TypeType.Table, table.GetTypeKind());
        Assert.Equal(2, table.Attributes.Count);
    }

    [Fact]
    public void ParseScript_reads_alter_table_add_and_drop_constraint()
    {
        var unit = Parser.TSQL.Sybase.Api.ParseScript(
            "CREATE TABLE t1 (id INT NOT NULL)\nGO\nCREATE TABLE t2 (id INT NOT NULL, t1id INT NULL)\nGO\n"
            + "ALTER TABLE t1 ADD CONSTRAINT pk1 PRIMARY KEY CLUSTERED (id) ON seg1\nGO\n"
            + "ALTER TABLE t2 ADD CONSTRAINT fk1 FOREIGN KEY (t1id) REFERENCES t1 (id), CONSTRAINT ck1 CHECK (zz > 0)\nGO\n"
            + "ALTER TABLE t1 DROP CONSTRAINT pk1");

        // Entries 0 and 2 are the two CREATE TABLEs, so the first ALTER is at 4; five statements
        // and four GOs make 9.
        var primary = Assert.IsType<AlterTableStatement3>(unit.Statements[4]);
        Assert.Equal(AlterTableType.Add, primary.GetAlterType());
        var key = Assert.Single(primary.ConstraintItems).Definition;
        // The constraint name pk1 is read from ColumnRef and CLUSTERED sets GetIsClustered; ON
        // seg1 adds no second constraint item, or Single would fail.
        Assert.Equal((AlterTableConstraintType.PrimaryKey, "pk1", true), (key.GetConstraintType(), key.ColumnRef.Name, key.GetIsClustered()));
        Assert.Equal(9, unit.Statements.Count);
        // One ALTER with two comma-separated constraints gives two ConstraintItems in source
        // order: FOREIGN KEY, then CHECK.
        var added = Assert.IsType<AlterTableStatement3>(unit.Statements[6]).ConstraintItems.Select(i => i.Definition).ToList();
        Assert.Equal([AlterTableConstraintType.ForeignKey, AlterTableConstraintType.Check], added.Select(c => c.GetConstraintType()));
        // The foreign key keeps its referenced table t1 and its own single-column list (t1id).
        Assert.Equal(("t1", "t1id"), (added[0].ReferencedTable.ObjectIdentifier.Name, Assert.Single(added[0].ColumnList).Name));
        var drop = Assert.IsType<AlterTableStatement3>(unit.Statements[8]);
        // DROP CONSTRAINT is held in PartitionItems, with the constraint name pk1 in Action.
        Assert.Equal(("pk1", AlterTableDropItemType.DropConstraint), (Assert.Single(drop.PartitionItems).Action.Name, drop.PartitionItems[0].GetDropItemType()));

        // The binder reads the constraints' columns against their tables.
        var binder = new Parser.TSQL.Sybase.Binding.SybaseBinder();
        // t1id and id resolve against t2 and t1, but zz in the CHECK names no column of t2, so it
        // is the only name left.
        Assert.True(binder.Bind(unit));
        Assert.Equal(["zz"], binder.GetUnresolvedReferences(unit.Statements.Cast<Parser.Base.Interfaces.Ast.IStatement>().ToArray())
            .Select(u => u.Reference.ToString()));
    }

    [Fact]
    public void ParseScript_reads_keyword_named_calls_and_values_in_expressions()
    {
        var unit = Parser.TSQL.Sybase.Api.ParseScript("SELECT CAST(1 AS INT), LEFT('a', 1), CURRENT_TIMESTAMP\nGO\nIF UPDATE(qty) SELECT 1");

        // The empty SyntaxErrors shows that CAST, LEFT, CURRENT_TIMESTAMP and IF UPDATE(qty) all
        // parse.
        Assert.Empty(unit.SyntaxErrors);
        var items = Assert.IsType<SelectStatement>(unit.Statements[0]).SelectClause.Body.Query.SelectClause.Nodes.Cast<AssignmentNode2>().ToList();
        // CURRENT_TIMESTAMP, written without parentheses, is the third item: a
        // WrappedExpressionNode whose Inner9 carries the name.
        Assert.Equal("CURRENT_TIMESTAMP", Assert.IsType<WrappedExpressionNode>(items[2].Value).Inner9.Name);
        // IF UPDATE(qty) is at index 2 after the GO; its condition is a WrappedNode5 whose Inner7
        // holds the column qty.
        var condition = Assert.IsType<WrappedNode5>(Assert.IsType<IfElseStatement>(unit.Statements[2]).Condition);
        Assert.Equal("qty", condition.Inner7.ObjectIdentifier.Name);
    }

    [Fact]
    public void ParseScript_reads_coalesce_and_nullif_as_calls()
    {
        var unit = Parser.TSQL.Sybase.Api.ParseScript("SELECT COALESCE(qty, 2), NULLIF(qty, 0) FROM dbo.b WHERE qty > NULLIF(qty, 1)");

        var query = Assert.IsType<SelectStatement>(Assert.Single(unit.Statements)).SelectClause.Body.Query;
        // The two select items and the right side of the WHERE comparison, read from HavingClause,
        // are gathered, and each must be a QueryOptionsNode.
        var calls = query.SelectClause.Nodes.Cast<AssignmentNode2>().Select(i => i.Value)
            .Append(Assert.IsType<BinaryExpression2>(query.HavingClause.Expression).Right).Select(Assert.IsType<QueryOptionsNode>);
        // Each call keeps its two arguments as Options, so all three give a count of 2.
        Assert.Equal([("COALESCE", 2), ("NULLIF", 2), ("NULLIF", 2)], calls.Select(c => (c.Name.ObjectIdentifier.Name, c.Options.Count)));
    }

    [Fact]
    public void ParseScript_reads_a_column_level_reference_with_and_without_a_column_list()
    {
        var unit = Parser.TSQL.Sybase.Api.ParseScript(
            "CREATE TABLE dbo.b (id INT NOT NULL, a_id INT REFERENCES dbo.a(id))\nGO\nCREATE TABLE dbo.c (a_id INT REFERENCES dbo.a)");

        // Only the CREATE TABLE entries pass OfType, and in each the last column carries the
        // REFERENCES clause.
        var columns = unit.Statements.OfType<CreateTableStatement4>().Select(t => t.GetColumnDefinitions().Last()).ToList();
        Assert.Equal(2, columns.Count);
        Assert.All(columns, c => Assert.Equal(ColumnConstraintType.ForeignKey, Assert.Single(c.Options).GetConstraintType()));
        // the reference with no column list goes to Omni with no referenced column,
        // and back with an empty referenced column list; a reference without ON actions prints
        var omni = Parser.TSQL.Sybase.Api.AsOmni(unit.Statements.OfType<CreateTableStatement4>().Skip(1));
        // Skip(1) sends only dbo.c to Omni; its first and only column a_id carries the single
        // reference constraint.
        var references = Assert.Single(Assert.IsType<Parser.Omni.Ast.CreateTable>(Assert.Single(omni)).Columns[0].Constraints).References;
        Assert.Equal(("a", null), (references.ReferencedTable.Obj.Name, references.ReferencedColumn));
        var back = Assert.IsType<CreateTableStatement4>(Assert.Single(Parser.TSQL.Sybase.Api.FromOmni(omni).Statements)).GetColumnDefinitions();
        // Back from Omni, the foreign key is a ColumnDefinition2 option whose Identity holds the
        // referenced table and its column list.
        var foreignKey = Assert.IsType<ColumnDefinition2>(Assert.Single(Assert.Single(back).Options)).Identity;
        Assert.Equal(("a", 0), (foreignKey.ReferencedTable.ObjectIdentifier.Name, foreignKey.ReferencedColumns.Count));
        // The printed text of the parsed unit, dbo.b's reference with a column list included, must
        // contain the given text.
        Assert.Contains("aSpaceOpenParenidCloseParen", new Parser.TSQL.Sybase.StringOutput().Script(unit.Statements.Cast<AstNode>()));
    }

    // an ALTER TABLE that adds or drops a column, read as text, goes to Omni as
    // the other statements read as text do (no statement) rather than throwing
    [Fact]
    public void AsOmni_of_an_alter_table_read_as_text_gives_a_null_statement()
    {
        // The unit holds the two ALTER TABLEs and the GO, and OfType keeps only the two
        // AlterTableStatement3 entries.
        var unit = Parser.TSQL.Sybase.Api.ParseScript("ALTER TABLE dbo.t ADD c INT NULL\nGO\nALTER TABLE dbo.t DROP COLUMN c");

        var omni = Parser.TSQL.Sybase.Api.AsOmni(unit.Statements.OfType<AlterTableStatement3>());
        // AsOmni gives one result per input statement, a NullStatement for each here, so the count
        // stays 2 and positions line up.
        Assert.Equal(2, omni.Count);
        Assert.All(omni, s => Assert.IsType<Parser.Omni.Ast.NullStatement>(s));
    }

    [Fact]
    public void ParseScript_reads_is_null_and_is_not_null()
    {
        var unit = Parser.TSQL.Sybase.Api.ParseScript("SELECT id FROM t WHERE name IS NOT NULL AND id IS NULL");

        // The AND joins the two tests, read from HavingClause: IS NOT NULL on the left, IS NULL on
        // the right.
        var where = Assert.IsType<BinaryExpression2>(Assert.IsType<SelectStatement>(Assert.Single(unit.Statements)).SelectClause.Body.Query.HavingClause.Expression);
        var notNull = Assert.IsType<NotExpression2>(where.Left);
        var isNull = Assert.IsType<NotExpression2>(where.Right);
        // Both forms share NotExpression2, and IsNegated tells them apart: true for IS NOT NULL,
        // false for IS NULL.
        Assert.Equal((true, false), (notNull.IsNegated(), isNull.IsNegated()));
        Assert.Equal("name", Assert.IsType<FullyQualifiedNameNode>(notNull.Operand).ObjectIdentifier.Name);
    }

    [Fact]
    public void ParseScript_reads_a_parenthesized_condition_and_a_scalar_subquery()
    {
        var unit = Parser.TSQL.Sybase.Api.ParseScript("IF (@a = 1 OR @b = 2) SELECT id FROM t WHERE id = (SELECT MAX(id) FROM t)");

        var ifElse = Assert.IsType<IfElseStatement>(Assert.Single(unit.Statements));
        // The parentheses around the OR become a DelegatingExpression whose Inner6 is the OR
        // expression.
        var condition = Assert.IsType<BinaryExpression2>(Assert.IsType<DelegatingExpression>(ifElse.Condition).Inner6);
        Assert.Equal(OperatorType.Or, condition.GetOperatorType());
        var where = Assert.IsType<BinaryExpression2>(Assert.IsType<SelectStatement>(ifElse.ThenStatement).SelectClause.Body.Query.HavingClause.Expression);
        // The scalar subquery on the right of id = is likewise a DelegatingExpression, wrapping a
        // QueryExpressionNode.
        Assert.IsType<QueryExpressionNode>(Assert.IsType<DelegatingExpression>(where.Right).Inner6);
    }

    [Fact]
    public void ParseScript_reads_an_exec_with_literal_arguments()
    {
        var unit = Parser.TSQL.Sybase.Api.ParseScript("EXEC p 1, 'a', @x OUTPUT\nSELECT 1");

        // The argument list ends before the next line's SELECT, so with no GO there are two
        // entries.
        Assert.Equal(2, unit.Statements.Count);
        var exec = Assert.IsType<ExecuteAsStatement>(unit.Statements[0]);
        Assert.Equal("p", exec.Options.ObjectIdentifier.Name);
        // The procedure name p is held in Options, and @x OUTPUT counts as one argument, making
        // three.
        Assert.Equal(3, exec.Arguments.Count);
    }

    [Fact]
    public void A_declare_ends_at_its_last_variable_before_go_or_the_next_statement()
    {
        var unit = Parser.TSQL.Sybase.Api.ParseScript(
            "DECLARE @x INT, @y VARCHAR(10) = 'a'\n"
            + "GO\n"
            + "BEGIN\n"
            + "  DECLARE @a INT\n"
            + "  SELECT @a = 1\n"
            + "END");

        // DECLARE, GO and the BEGIN ... END block make 3; the block holds the inner DECLARE @a and
        // the SELECT, so that DECLARE also stops before the next statement.
        Assert.Equal(3, unit.Statements.Count);
        var declare = Assert.IsType<DeclareVariableStatement>(unit.Statements[0]);
        Assert.Equal(["@x", "@y"], declare.Declarations.Select(d => d.Identifier.Name));
        // The initializer = 'a' on @y is kept as that declaration's Value.
        Assert.IsType<QuotedStringLiteral>(declare.Declarations[1].Value);
        var block = Assert.IsType<StatementBlock3>(unit.Statements[2]);
        Assert.Equal(2, block.Statements.Count);
        Assert.IsType<SelectStatement>(block.Statements[1]);
    }

    [Fact]
    public void ParseScript_reads_a_grant_to_public_and_a_view_with_check_option()
    {
        var unit = Parser.TSQL.Sybase.Api.ParseScript(
            "GRANT SELECT ON dbo.t1 TO public, u1\nGO\nCREATE VIEW v1 AS SELECT id FROM t1 a WITH CHECK OPTION");

        var grant = Assert.IsType<PrivilegeStatement3>(unit.Statements[0]);
        // public is listed among the grantees as a plain name, in source order with u1.
        Assert.Equal(["public", "u1"], grant.Grantees.Select(g => g.ObjectIdentifier.Name));
        var view = Assert.IsType<CreateViewStatement3>(unit.Statements[2]);
        Assert.Equal("v1", view.Name.ObjectIdentifier.Name);
        // WITH CHECK OPTION after the view's query sets GetIsWithCheck, so the alias a on t1 ends
        // before WITH.
        Assert.True(view.GetIsWithCheck());
    }

    [Fact]
    public void A_parsed_declare_cursor_prints()
    {
        var unit = Parser.TSQL.Sybase.Api.ParseScript("DECLARE c CURSOR FOR SELECT id FROM t");

        // Only printing is checked: the script text must contain the column name id from the
        // cursor's query.
        Assert.Contains("id", new Parser.TSQL.Sybase.StringOutput().Script(unit.Statements.Cast<AstNode>()));
    }

    [Fact]
    public void An_option_read_as_text_ends_before_go_or_the_next_statement()
    {
        var unit = Parser.TSQL.Sybase.Api.ParseScript(
            "UPDATE STATISTICS t1 WITH FULLSCAN\nGO\nUPDATE STATISTICS t2 WITH NORECOMPUTE\nSELECT 1");

        // Each option text ends at GO or at the next statement: stats, GO, stats and SELECT give
        // 4, with SELECT last.
        Assert.Equal(4, unit.Statements.Count);
        Assert.IsType<SelectStatement>(unit.Statements[3]);
    }

    [Fact]
    public void A_create_database_on_file_specs_may_end_there_or_go_on_with_collate()
    {
        var unit = Parser.TSQL.Sybase.Api.ParseScript(
            "CREATE DATABASE d1 ON (NAME = d1_dat, FILENAME = 'd1.mdf')\nGO\n"
            + "CREATE DATABASE d2 ON (NAME = d2_dat, FILENAME = 'd2.mdf') COLLATE Latin1_General_CI_AS");

        // Both CREATE DATABASE statements parse to ProcedureDefinition2, with the name in Block,
        // one file spec each in Parameters, and d2's COLLATE name in Value.
        var databases = unit.Statements.OfType<ProcedureDefinition2>().ToList();
        Assert.Equal(["d1", "d2"], databases.Select(d => d.Block.ObjectIdentifier.Name));
        Assert.All(databases, d => Assert.Single(d.Parameters));
        Assert.Equal("Latin1_General_CI_AS", databases[1].Value.Name);
    }

    [Fact]
    public void Go_ends_a_procedure_body()
    {
        var unit = Parser.TSQL.Sybase.Api.ParseScript("CREATE PROCEDURE p AS SELECT 1\nGO\nSELECT 2");

        Assert.Equal(3, unit.Statements.Count);
        // The procedure body ends at GO, so it holds only SELECT 1, and SELECT 2 is entry 2 after
        // the GO.
        Assert.Single(Assert.IsType<CreateProcedureStatement>(unit.Statements[0]).Statements);
        Assert.IsType<SelectStatement>(unit.Statements[2]);
    }

    [Fact]
    public void SybaseBinder_does_not_name_an_unknown_column_after_a_procedure_parameter()
    {
        const string sql = "CREATE PROCEDURE p2 @a INT AS SELECT id FROM t1 WHERE id = @a";
        var unit = Parser.TSQL.Sybase.Api.ParseScript(sql);
        var binder = new Parser.TSQL.Sybase.Binding.SybaseBinder();

        Assert.True(binder.Bind(unit));
        // The order follows the source text: the select-list id, then t1, then the id in the
        // WHERE.
        var unresolved = binder.GetUnresolvedReferences(unit.Statements.Cast<Parser.Base.Interfaces.Ast.IStatement>().ToArray());

        // t1 is declared nowhere, so it and its column are unknown; the parameter @a resolves.
        Assert.Equal(["id", "t1", "id"], unresolved.Select(u => u.Reference.ToString()));
    }

    // REJECT_TYPE = PERCENTAGE is kept as such
    [Fact]
    public void External_table_keeps_reject_type_percentage()
    {
        var unit = Parser.TSQL.Sybase.Api.ParseScript(
            "CREATE EXTERNAL TABLE dbo.e (id INT) WITH (LOCATION = '/x', DATA_SOURCE = ds, FILE_FORMAT = ff, REJECT_TYPE = PERCENTAGE, REJECT_VALUE = 5)");

        // The statement can hold more than one RejectClause, but only one has a type other than
        // Invalid, and that one must read Percentage from REJECT_TYPE = PERCENTAGE.
        var reject = Assert.Single(unit.Statements[0].GetAllChildrenRecursivelyOfType<RejectClause>(), r => r.GetRejectType() != RejectTypeType.Invalid);
        Assert.Equal(RejectTypeType.Percentage, reject.GetRejectType());
    }
}
