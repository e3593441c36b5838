/*
 * Drives the Fabric Warehouse API over small scripts and checks the trees it builds. ParseScript
 * turns text into a unit of statements, whose nodes are reached through typed properties and Get
 * accessors that return enums. Other tests pass the parsed statements on to Cleanup, which edits
 * the tree in place, to AsOmni, which converts it to Omni nodes, to the partition and limitation
 * analyzers, and to StringOutput, whose printed text is searched for separator names. Malformed
 * input takes two paths: the one-argument ParseScript throws TranspilationException, while the
 * overload with out parameters hands back a unit that the analyzers still accept.
 */
using System.Linq;
using Meta.Partitioning.Descriptors;
using Parser.Base;
using Parser.TSQL.Base;
using Xunit;

namespace Parser.Tests;

// The warehouse dialect: FabricWarehouseLexer + AlterStatementParser2.
public class FabricTests
{
    [Fact]
    public void ParseScript_reads_a_create_table_a_select_with_a_join_and_an_insert_with_a_column_list()
    {
        // Three statements on separate lines, with one schema-qualified and one unqualified table;
        // each one's tree is checked rather than printed text.
        var unit = Parser.TSQL.FabricWarehouse.Api.ParseScript(
            "CREATE TABLE dbo.t1 (id INT NOT NULL, name VARCHAR(20) NULL);\n"
            + "SELECT a.id, COUNT(*) FROM dbo.t1 a INNER JOIN t2 b ON a.id = b.id WHERE a.id > 1;\n"
            + "INSERT INTO dbo.t1 (id, name) VALUES (1, 'x');");

        Assert.Empty(unit.SyntaxErrors);
        // Exactly three statements come back, so indexes 0 to 2 are the CREATE, the SELECT and the
        // INSERT.
        Assert.Equal(3, unit.Statements.Count);

        var table = Assert.IsType<CreateTableStatement3>(unit.Statements[0]);
        Assert.Equal(("dbo", "t1"), (table.TableName.SchemaIdentifier.Name, table.TableName.ObjectIdentifier.Name));
        // Each column entry exposes its definition through DefaultValue; names and nullabilities
        // are read from there, with NOT NULL and NULL each giving its own NullabilityType.
        var columns = table.Columns.Select(c => c.DefaultValue).ToList();
        Assert.Equal(["id", "name"], columns.Select(c => c.Name.Name));
        Assert.Equal([NullabilityType.NotNull, NullabilityType.Null], columns.Select(c => c.GetNullability()));

        var query = Assert.IsType<SelectStatement>(unit.Statements[1]).SelectClause.Body.Query;
        // Select items are AssignmentNode2 entries whose Value holds the expression: a qualified
        // name for a.id and a QueryOptionsNode named COUNT for COUNT(*).
        var items = query.SelectClause.Nodes.Cast<AssignmentNode2>().Select(n => n.Value).ToList();
        var column = Assert.IsType<FullyQualifiedNameNode>(items[0]);
        Assert.Equal(("a", "id"), (column.SchemaIdentifier.Name, column.ObjectIdentifier.Name));
        Assert.Equal("COUNT", Assert.IsType<QueryOptionsNode>(items[1]).Name.ObjectIdentifier.Name);
        // The FROM sources are read from GroupByClause.TableSources; the single source is the
        // join, whose Right side holds t2 with alias b and whose Target is the ON equality.
        var join = Assert.Single(query.GroupByClause.TableSources).JoinedTable;
        Assert.Equal(TableJoinType.InnerJoin, join.Modifier.GetJoinType());
        var right = Assert.IsType<NamedObjectReference>(join.Right.TableReference);
        Assert.Equal(("t2", "b"), (right.Name.ObjectIdentifier.Name, right.Alias.Name));
        Assert.Equal(OperatorType.Equality, Assert.IsType<BinaryExpression2>(join.Target).GetOperatorType());

        var insert = Assert.IsType<InsertStatement>(unit.Statements[2]);
        Assert.Equal("t1", insert.TableName.ObjectIdentifier.Name);
        Assert.Equal(["id", "name"], insert.Columns.Select(c => c.ObjectIdentifier.Name));
        // One VALUES row with two entries, matching the two listed columns.
        Assert.Equal(2, Assert.Single(insert.Values).Entries.Count);
    }

    /// <summary>
    /// Each input stops mid-statement: after WHERE, inside a column list, and inside VALUES.
    /// </summary>
    [Theory]
    [InlineData("SELECT a FROM t WHERE")]
    [InlineData("CREATE TABLE t (id")]
    [InlineData("INSERT INTO t (a) VALUES (")]
    public void ParseScript_of_a_malformed_script_throws_the_parser_error(string sql)
    {
        // The one-argument ParseScript throws here rather than returning a unit that lists syntax
        // errors.
        Assert.Throws<TranspilationException>(() => Parser.TSQL.FabricWarehouse.Api.ParseScript(sql));
    }

    [Fact]
    public void AnalyzePartitions_reads_the_range_partition_of_a_create_table()
    {
        // RANGE RIGHT over integer bounds gives ExplicitIntegralPartitioning with IsRight true,
        // and Definition holds the PARTITION clause as written, without the enclosing WITH
        // parentheses.
        var integral = Assert.IsType<ExplicitIntegralPartitioning>(Parser.TSQL.FabricWarehouse.Analyzer.Partitions.AnalyzePartitions(
            "CREATE TABLE dbo.s (id INT NOT NULL, amount DECIMAL(10,2)) WITH (PARTITION (id RANGE RIGHT FOR VALUES (100, 200)))"));
        Assert.True(integral.IsRight);
        Assert.Equal("PARTITION (id RANGE RIGHT FOR VALUES (100, 200))", integral.Definition);

        // A DATE column with string bounds gives DatePartitioning, and RANGE LEFT leaves IsRight
        // false; a table with no WITH clause gives NoPartitioning.
        var dates = Assert.IsType<DatePartitioning>(Parser.TSQL.FabricWarehouse.Analyzer.Partitions.AnalyzePartitions(
            "CREATE TABLE dbo.s (d DATE) WITH (PARTITION (d RANGE LEFT FOR VALUES ('2020-01-01', '2021-01-01')))"));
        Assert.False(dates.IsRight);

        Assert.IsType<NoPartitioning>(Parser.TSQL.FabricWarehouse.Analyzer.Partitions.AnalyzePartitions("CREATE TABLE dbo.s (id INT)"));
    }

    [Fact]
    public void Group_by_grouping_sets_keeps_one_set_per_parenthesized_list()
    {
        var unit = Parser.TSQL.FabricWarehouse.Api.ParseScript("SELECT a, b, SUM(c) FROM t GROUP BY GROUPING SETS ((a, b), (a), ())");

        // The GROUP BY is reached through OrderByClause and its sets through HavingClause as an
        // OptionListNode; each set holds one item whose Members count its columns, so (a, b), (a)
        // and () give 2, 1 and 0.
        var groupBy = Assert.IsType<SelectStatement>(Assert.Single(unit.Statements)).SelectClause.Body.Query.OrderByClause;
        Assert.Equal(GroupByClauseType.GroupingSets, groupBy.GetClauseType());
        var sets = Assert.IsType<OptionListNode>(groupBy.HavingClause).Items;
        Assert.Equal([2, 1, 0], sets.Select(s => Assert.Single(s.Items).Members.Count));
    }

    // the key column may be declared without nullability or explicitly NULL
    [Theory]
    [InlineData("id INT")]
    [InlineData("id INT NULL")]
    public void Cleanup_makes_the_column_of_a_primary_key_added_by_alter_table_not_null(string column)
    {
        // The ALTER names the table DBO.T1 while the CREATE writes dbo.t1, so the expected NOT
        // NULL shows Cleanup matching the table name regardless of case.
        var unit = Parser.TSQL.FabricWarehouse.Api.ParseScript(
            "CREATE TABLE dbo.t1 (" + column + ", name VARCHAR(20));\n"
            + "ALTER TABLE DBO.T1 ADD CONSTRAINT pk1 PRIMARY KEY NONCLUSTERED (id) NOT ENFORCED;\n"
            + "ALTER TABLE dbo.t1 DROP COLUMN name;");
        // Empty statements are removed so indexes 0 to 2 pick the CREATE and the two ALTERs.
        var statements = unit.Statements.Where(s => s is not EmptyStatement).ToList();

        var add = Assert.IsType<AlterTableStatement3>(statements[1]);
        Assert.Equal(AlterTableType.Add, add.GetAlterType());
        var key = Assert.Single(add.ConstraintItems).Definition;
        // The constraint's name pk1 is read through ColumnRef.
        Assert.Equal((AlterTableConstraintType.PrimaryKey, "pk1"), (key.GetConstraintType(), key.ColumnRef.Name));
        var drop = Assert.IsType<AlterTableStatement3>(statements[2]);
        Assert.Equal(AlterTableDropItemType.DropColumn, Assert.Single(drop.PartitionItems).GetDropItemType());

        // Cleanup edits the statements in place; the CREATE TABLE is read back afterward to see
        // the change.
        Parser.TSQL.FabricWarehouse.Api.Cleanup(statements.Cast<Parser.Base.Interfaces.Ast.IStatement>().ToList());

        var columns = Assert.IsType<CreateTableStatement3>(statements[0]).Columns.Select(c => c.DefaultValue).ToList();
        // id becomes NotNull whether it was declared with no nullability or as NULL, while name,
        // outside the key, keeps NotSpecified.
        Assert.Equal([NullabilityType.NotNull, NullabilityType.NotSpecified], columns.Select(c => c.GetNullability()));
    }

    [Fact]
    public void An_atomic_block_keeps_its_options_and_statements()
    {
        // A natively compiled procedure whose body opens with BEGIN ATOMIC WITH two options and
        // holds two SELECTs.
        var unit = Parser.TSQL.FabricWarehouse.Api.ParseScript(
            "CREATE PROCEDURE p WITH NATIVE_COMPILATION, SCHEMABINDING AS BEGIN ATOMIC WITH "
            + "(TRANSACTION ISOLATION LEVEL = SNAPSHOT, LANGUAGE = N'us_english') SELECT 1; SELECT 2; END");

        var block = Assert.IsType<StatementAndBlockNode>(unit.GetAllChildrenRecursivelyOfType<StatementAndBlockNode>().Single());
        // Blocks holds the ATOMIC options in written order, and the first one's value reads as
        // Snapshot; the body's SELECTs are in Statements.
        Assert.Equal([AtomicSetOptionType.TransactionIsolationLevel, AtomicSetOptionType.Language], block.Blocks.Select(b => b.GetAtomicSetOption()));
        Assert.Equal(TransactionIsolation.Snapshot, block.Blocks[0].GetTransactionIsolation());
        Assert.Equal(2, block.Statements.Count(s => s is SelectStatement));
    }

    [Fact]
    public void Copy_into_keeps_columns_sources_and_typed_options()
    {
        // The column list gives name a DEFAULT and a field number, two source files are listed,
        // and CREDENTIAL takes a nested option list.
        var unit = Parser.TSQL.FabricWarehouse.Api.ParseScript(
            "COPY INTO dbo.t1 (id, name DEFAULT 'x' 2) FROM 'https://a/b.csv', 'https://a/c.csv' "
            + "WITH (FILE_TYPE = 'CSV', FIRSTROW = 2, CREDENTIAL = (IDENTITY = 'Shared Access Signature', SECRET = 'k'))");

        // COPY INTO parses to TableDefinitionStatement, which holds the columns in Statements, the
        // source files in Literals and the WITH options in References, each with a
        // CopyIntoOptionType.
        var copy = Assert.IsType<TableDefinitionStatement>(Assert.Single(unit.Statements));
        Assert.Equal("t1", copy.TableName.ObjectIdentifier.Name);
        Assert.Equal(["id", "name"], copy.Statements.Select(c => c.Name));
        Assert.Equal(2, copy.Literals.Count);
        Assert.Equal(
            [Parser.TSQL.FabricWarehouse.CopyIntoOptionType.FileType, Parser.TSQL.FabricWarehouse.CopyIntoOptionType.FirstRow, Parser.TSQL.FabricWarehouse.CopyIntoOptionType.Credential],
            copy.References.Select(o => o.GetOptionType()));
        // FIRSTROW = 2 keeps a value node.
        Assert.NotNull(copy.References[1].OptionValue);
    }

    [Fact]
    public void Control_flow_statements_and_ctes_get_their_own_nodes()
    {
        // Six statements, SET, IF/ELSE, TRY/CATCH, WHILE, BEGIN TRAN and a CTE query, expected as
        // the listed node types in that order once empty statements are removed.
        var unit = Parser.TSQL.FabricWarehouse.Api.ParseScript(
            "SET NOCOUNT ON;\n"
            + "IF EXISTS (SELECT 1 FROM t WHERE c IS NOT NULL) BEGIN SELECT 1; END ELSE BEGIN SELECT 2; END\n"
            + "BEGIN TRY SELECT 1; END TRY BEGIN CATCH SELECT 2; END CATCH\n"
            + "WHILE @x > 0 BEGIN SET @x = @x - 1; END\n"
            + "BEGIN TRAN t1;\n"
            + "WITH c (x) AS (SELECT id FROM t) SELECT x FROM c;");

        Assert.Empty(unit.SyntaxErrors);
        Assert.Equal(
            [typeof(WrappedNode3), typeof(IfElseStatement), typeof(BlockStatement), typeof(ConditionalStatement7), typeof(BoolOptionStatement), typeof(SelectStatement)],
            unit.Statements.Where(s => s is not EmptyStatement).Select(s => s.GetType()));
        // The IS NOT NULL inside the IF condition becomes a NotExpression2 that reports itself
        // negated.
        var isNotNull = Assert.Single(unit.Statements[1].GetAllChildrenRecursivelyOfType<NotExpression2>());
        Assert.True(isNotNull.IsNegated());
        Assert.IsType<StatementBlock3>(((IfElseStatement)unit.Statements.First(s => s is IfElseStatement)).ElseStatement);
        // A CTE before SELECT lands in WithClause; the next script puts a CTE before INSERT, where
        // its name c is read from Target.Items.
        Assert.NotNull(((SelectStatement)unit.Statements.Last(s => s is SelectStatement)).WithClause);

        var insert = Assert.IsType<InsertStatement>(Assert.Single(Parser.TSQL.FabricWarehouse.Api.ParseScript(
            "WITH c AS (SELECT id FROM t) INSERT INTO u SELECT id FROM c").Statements));
        Assert.Equal("c", Assert.Single(insert.Target.Items).Key.Name);
    }

    [Fact]
    public void DetectLimitations_reports_result_set_caching_in_a_procedure_and_nothing_for_a_syntax_error()
    {
        // SET RESULT_SET_CACHING inside a procedure body yields a limitation message naming it.
        Assert.Contains("Unsupported on calls: RESULT_SET_CACHING", Parser.TSQL.FabricWarehouse.Analyzer.FabricWarehouseAnalyzer.DetectLimitations(
            Parser.TSQL.FabricWarehouse.Api.ParseScript("CREATE PROCEDURE p AS BEGIN SET RESULT_SET_CACHING ON; SELECT 1; END")));
        // The out overload does not throw on the truncated WHERE, and for that broken unit
        // DetectLimitations reports nothing even though the script sets RESULT_SET_CACHING.
        Parser.TSQL.FabricWarehouse.Api.ParseScript("SET RESULT_SET_CACHING ON; SELECT a FROM t WHERE", out _, out var broken);
        Assert.Empty(Parser.TSQL.FabricWarehouse.Analyzer.FabricWarehouseAnalyzer.DetectLimitations(broken!));
    }

    [Fact]
    public void A_view_ending_at_a_table_alias_keeps_with_check_option_and_an_added_check_prints()
    {
        // WITH CHECK OPTION follows the table alias a directly; GetIsWithCheck returning true
        // shows the option was read for the view.
        var unit = Parser.TSQL.FabricWarehouse.Api.ParseScript(
            "CREATE VIEW v1 AS SELECT id FROM t1 a WITH CHECK OPTION;\nALTER TABLE dbo.o ADD CONSTRAINT ck CHECK (qty > 0);");

        Assert.True(Assert.IsType<CreateViewStatement3>(unit.Statements[0]).GetIsWithCheck());
        // StringOutput prints both statements, and only the presence of qty, the column in the
        // added CHECK, is checked.
        var text = new Parser.TSQL.FabricWarehouse.StringOutput().Script(unit.Statements.Cast<AstNode>());
        Assert.Contains("qty", text);
    }

    [Fact]
    public void Create_function_keeps_parameters_return_type_and_body()
    {
        // f is an inline table function returning a parenthesized query; g is a scalar function
        // with SCHEMABINDING and a BEGIN ... END body.
        var unit = Parser.TSQL.FabricWarehouse.Api.ParseScript(
            "CREATE FUNCTION dbo.f (@a INT, @b VARCHAR(10)) RETURNS TABLE AS RETURN (SELECT a FROM t WHERE b = @a);\n"
            + "CREATE FUNCTION dbo.g (@a INT) RETURNS INT WITH SCHEMABINDING AS BEGIN RETURN @a + 1 END");
        var functions = unit.Statements.OfType<CreateFunctionStatement>().ToList();

        Assert.Equal(2, functions.Count);
        // f has two parameters and FunctionType.Select, and its Declaration is set.
        Assert.Equal(("f", 2, FunctionType.Select), (functions[0].FunctionName.ObjectIdentifier.Name, functions[0].Parameters.Count, functions[0].GetFunctionType()));
        Assert.NotNull(functions[0].Declaration);
        // For g, FunctionType.Block marks the BEGIN body; its one WITH option is read from
        // ReturnColumns and its RETURN from FunctionOptions.Statements as a single
        // SingleExpressionStatement.
        Assert.Equal((FunctionType.Block, FunctionOptionType.SchemaBinding), (functions[1].GetFunctionType(), Assert.Single(functions[1].ReturnColumns).GetOption()));
        Assert.IsType<SingleExpressionStatement>(Assert.Single(functions[1].FunctionOptions.Statements));
    }

    [Fact]
    public void AsOmni_gives_the_omni_index_views_bulk_insert_and_rename_of_a_script()
    {
        // Five statements, one per Omni node kind checked below, in the same order.
        var unit = Parser.TSQL.FabricWarehouse.Api.ParseScript(
            "CREATE INDEX ix ON dbo.t1 (id DESC, name);\n"
            + "CREATE VIEW dbo.v AS SELECT id FROM dbo.t1;\n"
            + "CREATE MATERIALIZED VIEW dbo.mv WITH (DISTRIBUTION = HASH(id)) AS SELECT id, COUNT(*) AS n FROM dbo.t1 GROUP BY id;\n"
            + "COPY INTO dbo.t1 (id, name) FROM 'https://a/b.csv' WITH (FILE_TYPE = 'CSV', FIRSTROW = 2);\n"
            + "RENAME OBJECT dbo.t1 TO t2;");
        Assert.Empty(unit.SyntaxErrors);

        // Only T-SQL Statement nodes other than EmptyStatement are passed, so omni indexes follow
        // the script's order.
        var omni = Parser.TSQL.FabricWarehouse.Api.AsOmni(unit.Statements.OfType<Parser.TSQL.Base.Ast.Statement>().Where(s => s is not EmptyStatement));

        var index = Assert.IsType<Parser.Omni.Ast.CreateIndex>(omni[0]);
        Assert.Equal(("ix", "t1"), (index.Name.Name, index.OnTable.Obj.Name));
        // DESC on id sets Descending while name, with no order, leaves it false; each column's
        // single expression is a FullName.
        Assert.Equal([("id", true), ("name", false)], index.OnColumns.Select(c => (((Parser.Omni.Ast.FullName)c.GetSingleExpression()).Obj.Name, c.Descending)));
        Assert.Equal("v", Assert.IsType<Parser.Omni.Ast.CreateView>(omni[1]).Name.Obj.Name);
        var view = Assert.IsType<Parser.Omni.Ast.CreateMaterializedView>(omni[2]);
        Assert.Equal("mv", view.TableName.Obj.Name);
        Assert.NotNull(view.Query);
        var copy = Assert.IsType<Parser.Omni.Ast.BulkInsert>(omni[3]);
        // COPY INTO becomes a BulkInsert with the first source file as DataFile, and FILE_TYPE and
        // FIRSTROW map to DataFileType and FirstRow.
        Assert.Equal(("t1", "https://a/b.csv"), (copy.TableOrViewName.Obj.Name, copy.DataFile.LiteralValue()));
        Assert.Equal([Parser.Omni.BulkInsertOptionType.DataFileType, Parser.Omni.BulkInsertOptionType.FirstRow], copy.Options.Select(o => o.Type));
        var rename = Assert.Single(Assert.IsType<Parser.Omni.Ast.RenameTable>(omni[4]).Items);
        // RENAME OBJECT becomes a RenameTable with one item from t1 to t2.
        Assert.Equal(("t1", "t2"), (rename.OldName.Obj.Name, rename.NewName.Obj.Name));

        // Renaming a column through RENAME OBJECT ... COLUMN makes AsOmni throw
        // TranspilationNotImplementedException.
        Assert.Throws<TranspilationNotImplementedException>(() => Parser.TSQL.FabricWarehouse.Api.AsOmni(
            Parser.TSQL.FabricWarehouse.Api.ParseScript("RENAME OBJECT dbo.t1 COLUMN a TO b").Statements.OfType<Parser.TSQL.Base.Ast.Statement>().Where(s => s is not EmptyStatement)));
    }
    [Fact]
    public void Readers_taken_from_the_sibling_parsers_fill_their_nodes()
    {
        // Nine statements, one per reader; the result is indexed directly, so no empty statement
        // stands between them in this script.
        var statements = Parser.TSQL.FabricWarehouse.Api.ParseScript(
            "CREATE FULLTEXT STOPLIST sl FROM db.src AUTHORIZATION o;\nCREATE RULE r AS @v > 0;\n"
            + "CREATE SERVER ROLE r AUTHORIZATION o;\nCREATE EXTERNAL RESOURCE POOL p WITH (MAX_CPU_PERCENT = 10);\n"
            + "CREATE ROLE r AUTHORIZATION o;\nALTER PARTITION FUNCTION pf() SPLIT RANGE (10);\nDROP AVAILABILITY GROUP ag;\n"
            + "DROP XML SCHEMA COLLECTION dbo.c;\nSELECT * FROM OPENJSON(@j) WITH (id INT) AS j").Statements;

        var stoplist = Assert.IsType<ConditionalStatement5>(statements[0]);
        // The stoplist's name, source object and owner are read from First, Second and Third.
        Assert.Equal(("sl", "src", "o"), (stoplist.First.Name, stoplist.Second.ObjectIdentifier.Name, stoplist.Third.Name));
        var rule = Assert.IsType<AssignmentNode7>(statements[1]);
        Assert.Equal("r", rule.Name.ObjectIdentifier.Name);
        Assert.IsType<BinaryExpression2>(rule.Argument);
        var role = Assert.IsType<PairedExpressionNode>(statements[2]);
        // Both names of CREATE SERVER ROLE are SimpleName nodes, on the left and right of the
        // pair.
        Assert.Equal(("r", "o"), (((SimpleName) role.LeftExpression).Name, ((SimpleName) role.RightExpression).Name));
        var pool = Assert.IsType<ListStatementNode2>(statements[3]);
        Assert.Equal("p", ((SimpleName) pool.Target).Name);
        Assert.IsType<ResourcePoolItemNode2>(Assert.Single(pool.Items));
        var dbRole = Assert.IsType<TwoBranchStatement>(statements[4]);
        // CREATE ROLE keeps its name in ThenStatement and its owner in ElseStatement.
        Assert.Equal(("r", "o"), (dbRole.ThenStatement.Name, dbRole.ElseStatement.Name));

        // the base's readers, which text readers of this class hid before
        var split = Assert.IsType<AlterPartitionFunctionNode>(statements[5]);
        // SPLIT RANGE sets the alter type of the partition function node; the two DROP statements
        // after it each keep their object name.
        Assert.Equal(("pf", AlterPartitionFunctionType.SplitRange), (split.Name.Name, split.GetAlterType()));
        Assert.Equal("ag", Assert.IsType<NamedFlagStatement>(statements[6]).NameNode.Name);
        Assert.Equal("c", Assert.IsType<WrappedStatement>(statements[7]).Name.ObjectIdentifier.Name);
        // OPENJSON reaches its own branch of the table source reader, not the rowset reader
        var source = Assert.Single(Assert.IsType<SelectStatement>(statements[8]).SelectClause.Body.Query.GroupByClause.TableSources);
        Assert.Equal(TableSourceType.OpenJson, source.GetSourceType());
    }

    // a table alias is written after AS, as the column alias is
    [Fact]
    public void Printer_writes_a_table_alias_after_as()
    {
        // The table aliases o and c are written without AS, the column alias n with it.
        var unit = Parser.TSQL.FabricWarehouse.Api.ParseScript(
            "CREATE TABLE dbo.orders (id INT, cid INT);\nSELECT o.id AS n FROM dbo.orders o JOIN dbo.customers c ON o.cid = c.id;");

        var text = new Parser.TSQL.FabricWarehouse.StringOutput().Script(unit.Statements.Cast<AstNode>());

        // the base writer writes its separators by name, and AS is hidden: "#" + its id
        const string asKeyword = "Space#-322467819Space";
        // Each alias must follow its name with the AS separator between them, for the column alias
        // n as for both table aliases.
        Assert.Contains("id" + asKeyword + "n", text);
        Assert.Contains("orders" + asKeyword + "o", text);
        Assert.Contains("customers" + asKeyword + "c", text);
    }

    // a column's DEFAULT may stand before NOT NULL
    [Fact]
    public void Create_table_reads_a_default_before_not_null()
    {
        var unit = Parser.TSQL.FabricWarehouse.Api.ParseScript("CREATE TABLE dbo.c (flag BIT DEFAULT 0 NOT NULL)");

        // The only column's definition is read through DefaultValue: NOT NULL after DEFAULT still
        // sets nullability, and DEFAULT is its single option.
        var column = Assert.Single(Assert.IsType<CreateTableStatement3>(Assert.Single(unit.Statements)).Columns).DefaultValue;
        Assert.Equal(NullabilityType.NotNull, column.GetNullability());
        Assert.Equal(ColumnConstraintType.Default, Assert.Single(column.Options).GetConstraintType());
    }

    // an added column's DEFAULT, alone, before or after NOT NULL
    [Fact]
    public void Alter_table_add_reads_a_column_default()
    {
        // Three added columns cover DEFAULT alone, DEFAULT then NOT NULL, and NOT NULL then
        // DEFAULT.
        var unit = Parser.TSQL.FabricWarehouse.Api.ParseScript("ALTER TABLE dbo.c ADD f1 BIT DEFAULT 0, f2 BIT DEFAULT 0 NOT NULL, f3 BIT NOT NULL DEFAULT 0;");

        var items = Assert.IsType<AlterTableStatement3>(Assert.Single(unit.Statements)).ConstraintItems;
        // Each item's HeaderItems give the alter item types in written order, joined with spaces
        // into one string per column.
        Assert.Equal(["Default", "Default NotNull", "NotNull Default"],
            items.Select(i => string.Join(" ", i.Options.HeaderItems.Select(o => o.GetAlterItemType()))));
    }

    // a simple CASE (the operand before WHEN) reads
    [Fact]
    public void ParseScript_reads_a_simple_case()
    {
        var unit = Parser.TSQL.FabricWarehouse.Api.ParseScript("SELECT CASE qty WHEN 1 THEN 'one' ELSE 'other' END FROM dbo.items");

        var query = Assert.IsType<SelectStatement>(Assert.Single(unit.Statements)).SelectClause.Body.Query;
        var simple = Assert.IsType<CaseExpression2>(Assert.IsType<AssignmentNode2>(Assert.Single(query.SelectClause.Nodes)).Value);
        // The operand qty is read from ElseExpression, and WhenExpressions holds the one WHEN
        // branch.
        Assert.Equal(("qty", 1), (Assert.IsType<FullyQualifiedNameNode>(simple.ElseExpression).ObjectIdentifier.Name, simple.WhenExpressions.Count));
    }

    // CREATE TYPE reads as a generic statement
    [Fact]
    public void ParseScript_reads_a_create_type()
    {
        var unit = Parser.TSQL.FabricWarehouse.Api.ParseScript("CREATE TYPE dbo.t FROM INT");

        Assert.IsType<CreateGenericStatement>(Assert.Single(unit.Statements));
    }

    // OUTPUT ... INTO is written once, IDENTITY_INSERT's table and ON are apart, old-style RAISERROR
    // gets no closing parenthesis (the base writer's "#-322502800")
    [Theory]
    [InlineData("DELETE FROM dbo.t OUTPUT deleted.id INTO @x WHERE id = 1", "deleted#-322504098id", 1)]
    [InlineData("SET IDENTITY_INSERT dbo.t ON", "tSpaceON", 1)]
    [InlineData("RAISERROR 50001 'msg'", "#-322502800", 0)]
    public void Printer_writes_output_into_identity_insert_and_raiserror_as_read(string sql, string part, int count)
    {
        var text = new Parser.TSQL.FabricWarehouse.StringOutput().Script(
            Parser.TSQL.FabricWarehouse.Api.ParseScript(sql).Statements.Cast<AstNode>());

        // Splitting on the part yields one piece more than its occurrences, so Length - 1 counts
        // them; for example "a#b#c" split on "#" gives three pieces, a count of 2.
        Assert.Equal(count, text.Split(part).Length - 1);
    }

    // REJECT_TYPE = PERCENTAGE is kept as such
    [Fact]
    public void External_table_keeps_reject_type_percentage()
    {
        // REJECT_TYPE = PERCENTAGE comes with REJECT_VALUE = 5 among the external table's options.
        var unit = Parser.TSQL.FabricWarehouse.Api.ParseScript(
            "CREATE EXTERNAL TABLE dbo.e (id INT) WITH (LOCATION = '/x', DATA_SOURCE = ds, FILE_FORMAT = ff, REJECT_TYPE = PERCENTAGE, REJECT_VALUE = 5)");

        // Only reject clauses whose type is not Invalid are kept, and exactly one has to remain.
        var reject = Assert.Single(unit.Statements[0].GetAllChildrenRecursivelyOfType<RejectClause>(), r => r.GetRejectType() != RejectTypeType.Invalid);
        Assert.Equal(RejectTypeType.Percentage, reject.GetRejectType());
    }
}
