/*
 * Tests the Synapse dialect through its public entry points, each starting from a literal SQL
 * string. ParseScript builds a compilation unit, and most tests walk its statements node by node
 * with Assert.IsType, which both checks and casts, so a wrong tree shape fails at the first node
 * that does not match. AnalyzePartitions turns a table's partition clause into a descriptor.
 * StringOutput prints a tree back to text. SynapseBinder resolves column references against tables
 * declared earlier in the same script, and RefactorToFabricWarehouse rewrites a script's text.
 * Where printed or rewritten text is involved, the tests check the order and position of known
 * names rather than the whole output.
 */
using System.Linq;
using Meta.Partitioning.Descriptors;
using Parser.Base;
using Parser.TSQL.Base;
using Xunit;

namespace Parser.Tests;

// The Synapse dialect: SynapseLexer + TSqlClauseParser.
public class SynapseTests
{
    [Fact]
    public void ParseScript_gives_a_create_table_statement()
    {
        // The two column definitions belong to one statement, so Assert.Single fails if the parser
        // splits the definition or drops part of it.
        var unit = Parser.TSQL.Synapse.Api.ParseScript("CREATE TABLE dbo.t1 (id INT NOT NULL, name VARCHAR(20) NULL)");

        // Checking for no syntax errors first means a parse that reports errors but still yields a
        // statement cannot pass.
        Assert.Empty(unit.SyntaxErrors);
        Assert.IsType<CreateTableStatement6>(Assert.Single(unit.Statements));
    }

    [Fact]
    public void ParseScript_of_a_malformed_script_gives_the_parser_error()
    {
        // A lone SELECT has no select list. The Synapse entry point raises TranspilationException
        // here instead of returning a unit with SyntaxErrors filled in.
        Assert.Throws<TranspilationException>(() => Parser.TSQL.Synapse.Api.ParseScript("SELECT"));
    }

    [Fact]
    public void AnalyzePartitions_reads_a_range_partition_on_an_integer_column()
    {
        // The distribution and the partition sit together in one WITH clause. The partition column
        // id is INT, which is what the integral descriptor type below is checked against.
        var partitioning = Parser.TSQL.Synapse.Analyzer.Partitions.AnalyzePartitions(
            "CREATE TABLE dbo.s (id INT NOT NULL, amount DECIMAL(10,2)) "
            + "WITH (DISTRIBUTION = HASH(id), PARTITION (id RANGE RIGHT FOR VALUES (100, 200)))");

        var integral = Assert.IsType<ExplicitIntegralPartitioning>(partitioning);
        // RANGE RIGHT is what sets IsRight; the boundary values 100 and 200 are not checked here.
        Assert.True(integral.IsRight);
    }

    [Fact]
    public void ParseScript_gives_a_select_with_a_join_and_an_insert_with_a_column_list()
    {
        var unit = Parser.TSQL.Synapse.Api.ParseScript(
            "SELECT a.id, COUNT(*) FROM dbo.t1 a INNER JOIN t2 b ON a.id = b.id;\n"
            + "INSERT INTO dbo.t1 (id, name) VALUES (1, 'x')");

        // The semicolon splits the script, so there must be exactly two statements.
        Assert.Equal(2, unit.Statements.Count);
        var select = Assert.IsType<SelectStatement>(unit.Statements[0]);
        // The query block under the select statement. In this tree the FROM sources are read
        // through GroupByClause.TableSources and WHERE through HavingClause (see the OPENJSON
        // test), and the tests follow those fields as the parser fills them.
        var query = select.SelectClause.Body.Query;
        // Each select item is an AssignmentNode2 whose Value holds the expression. Cast throws if
        // any item has another type, which also fails the test.
        var items = query.SelectClause.Nodes.Cast<AssignmentNode2>().Select(n => n.Value).ToList();
        var column = Assert.IsType<FullyQualifiedNameNode>(items[0]);
        // a.id is a two-part name: the alias a is in SchemaIdentifier and the column id is in
        // ObjectIdentifier.
        Assert.Equal(("a", "id"), (column.SchemaIdentifier.Name, column.ObjectIdentifier.Name));
        // COUNT(*) is a QueryOptionsNode. The function name is in Name, and the single argument *
        // is the Operand of its only option.
        var count = Assert.IsType<QueryOptionsNode>(items[1]);
        Assert.Equal("COUNT", count.Name.ObjectIdentifier.Name);
        Assert.IsType<SimpleNode>(Assert.Single(count.Options).Operand);

        // The one FROM source holds the whole INNER JOIN.
        var join = Assert.Single(query.GroupByClause.TableSources).JoinedTable;
        Assert.Equal(TableJoinType.InnerJoin, join.Modifier.GetJoinType());
        var left = Assert.IsType<NamedObjectReference>(join.Left.TableReference);
        var right = Assert.IsType<NamedObjectReference>(join.Right.TableReference);
        Assert.Equal(("dbo", "t1", "a"), (left.Name.SchemaIdentifier.Name, left.Name.ObjectIdentifier.Name, left.Alias.Name));
        Assert.Equal(("t2", "b"), (right.Name.ObjectIdentifier.Name, right.Alias.Name));
        // The ON condition is in Target. Its right side b.id again puts the alias in
        // SchemaIdentifier.
        var on = Assert.IsType<BinaryExpression2>(join.Target);
        Assert.Equal(OperatorType.Equality, on.GetOperatorType());
        Assert.Equal("b", Assert.IsType<FullyQualifiedNameNode>(on.Right).SchemaIdentifier.Name);

        var insert = Assert.IsType<InsertStatement>(unit.Statements[1]);
        Assert.Equal("t1", insert.TableName.ObjectIdentifier.Name);
        // Compares the column list of the INSERT in order: id, then name.
        Assert.Equal(["id", "name"], insert.Columns.Select(c => c.ObjectIdentifier.Name));
        // One VALUES row holding the two entries 1 and 'x'.
        Assert.Equal(2, Assert.Single(insert.Values).Entries.Count);
    }

    [Fact]
    public void StringOutput_prints_the_tree_not_the_source_text()
    {
        // The printer's keywords and punctuation are hidden strings (placeholders here), so the
        // printed text does not parse again; it is the same for two spellings of one tree.
        static string Print(string sql) => Parser.TSQL.Synapse.StringOutput.ScriptStatements(
            Parser.TSQL.Synapse.Api.ParseScript(sql).Statements.Cast<Parser.Base.Interfaces.Ast.IStatement>());

        // The reference print, which the other spellings below are compared with.
        var printed = Print("SELECT a.id, COUNT(*) FROM t1 a INNER JOIN t2 b ON a.id = b.id");

        // Same tree, different spelling: lower-case keywords, extra spaces and a line break give
        // the same printed text, because the printer works from the tree.
        Assert.Equal(printed, Print("select   a.id,COUNT( * )\nfrom t1 a inner join t2 b on a.id=b.id"));
        // Changing only t2 to t3 changes the output, so table names are printed from the tree.
        Assert.NotEqual(printed, Print("SELECT a.id, COUNT(*) FROM t1 a INNER JOIN t3 b ON a.id = b.id"));
        // Looks up the first ordinal position of each name; a result of -1 means the name was not
        // printed.
        var names = new[] { "id", "COUNT", "t1", "t2", "b" }.Select(n => printed.IndexOf(n, System.StringComparison.Ordinal)).ToList();
        Assert.DoesNotContain(-1, names);
        // The positions are already in ascending order only if the names come out in source order:
        // id, COUNT, t1, t2, then b.
        Assert.Equal(names.OrderBy(i => i), names);
    }

    [Fact]
    public void ParseScript_reads_module_definitions_into_their_parts()
    {
        // Four module definitions separated by GO lines; the procedure body has no BEGIN...END.
        var unit = Parser.TSQL.Synapse.Api.ParseScript(
            "CREATE VIEW dbo.v (a, b) WITH SCHEMABINDING AS SELECT x, y FROM dbo.t WITH CHECK OPTION\nGO\n"
            + "ALTER PROCEDURE dbo.p @id INT, @name VARCHAR(10) = 'x' AS SELECT @id; UPDATE t SET name = @name WHERE id = @id\nGO\n"
            + "CREATE TRIGGER tr ON dbo.t AFTER INSERT, UPDATE AS BEGIN SELECT 1; SELECT 2 END\nGO\n"
            + "CREATE FUNCTION dbo.f (@a INT) RETURNS TABLE AS RETURN (SELECT x FROM t WHERE id = @a)");

        // Dropping PassThroughStatement entries puts the four definitions at indexes 0 to 3 of the
        // list used below.
        var statements = unit.Statements.Where(s => s is not PassThroughStatement).ToList();
        var view = Assert.IsType<CreateViewStatement3>(statements[0]);
        Assert.Equal("v", view.Name.ObjectIdentifier.Name);
        // The view's column list (a, b) is read from Options, and SCHEMABINDING is the only entry
        // of ColumnSpec.
        Assert.Equal(["a", "b"], view.Options.Select(o => o.Name));
        Assert.Equal(ViewAttributeType.SchemaBinding, Assert.Single(view.ColumnSpec.Entries).GetAttributeType());
        // The view's inner query has two select items, x and y.
        Assert.Equal(2, view.Select.SelectClause.Body.Query.SelectClause.Nodes.Count);
        // WITH CHECK OPTION comes after the query, yet it is still recorded on the view.
        Assert.True(view.GetIsWithCheck());

        // The parameters are in Clauses. @name's default 'x' does not add a third entry.
        var procedure = Assert.IsType<CompoundStatement8>(statements[1]);
        Assert.Equal(["@id", "@name"], procedure.Clauses.Select(c => c.Target.Name));
        // Without BEGIN...END, both the SELECT and the UPDATE after AS belong to the procedure, up
        // to the next GO.
        Assert.Collection(procedure.Statements, s => Assert.IsType<SelectStatement>(s), s => Assert.IsType<UpdateStatement2>(s));

        var trigger = Assert.IsType<CreateTriggerStatement>(statements[2]);
        // The trigger name, the table it is on, and AFTER as the trigger type.
        Assert.Equal(("tr", "t", TriggerType.After), (trigger.Name.ObjectIdentifier.Name, trigger.Owner.ObjectIdentifier.Name, trigger.GetTriggerType()));
        // AFTER INSERT, UPDATE gives one attribute per event; the BEGIN...END body gives two
        // statements.
        Assert.Equal(2, trigger.Attributes.Count);
        Assert.Equal(2, trigger.BodyStatements.Count);

        var function = Assert.IsType<CreateFunctionStatement>(statements[3]);
        // An inline function (RETURNS TABLE AS RETURN (SELECT ...)) is read as
        // FunctionType.Select.
        Assert.Equal(FunctionType.Select, function.GetFunctionType());
        Assert.Equal("@a", Assert.Single(function.Parameters).Target.Name);
        Assert.NotNull(function.Declaration);
    }

    [Fact]
    public void ParseScript_reads_grant_truncate_set_and_alter_table()
    {
        // Seven statements joined by semicolons only, with no line breaks between them.
        var unit = Parser.TSQL.Synapse.Api.ParseScript(
            "GRANT SELECT, INSERT ON dbo.t TO u1, u2 WITH GRANT OPTION;"
            + "TRUNCATE TABLE dbo.t WITH (PARTITIONS (1, 3 TO 5));"
            + "SET NOCOUNT, XACT_ABORT ON;"
            + "SET @total += 1;"
            + "ALTER TABLE dbo.t ADD c1 INT NOT NULL DEFAULT 0;"
            + "ALTER TABLE dbo.t DROP COLUMN a, b;"
            + "ALTER TABLE dbo.t ALTER COLUMN a DECIMAL(10,2) NULL");

        var grant = Assert.IsType<PrivilegeStatement3>(unit.Statements[0]);
        // One permission per listed privilege, in source order.
        Assert.Equal([PermissionType.Select, PermissionType.Insert], grant.Columns.Select(p => p.GetPermission()));
        // The object dbo.t of the GRANT is read from the Grantor field.
        Assert.Equal("t", grant.Grantor.ObjectIdentifier.Name);
        Assert.Equal(["u1", "u2"], grant.Grantees.Select(g => g.ObjectIdentifier.Name));
        // WITH GRANT OPTION at the end sets this flag.
        Assert.True(grant.GetWithGrantOption());

        // The PARTITIONS list becomes the Statements of a CompoundStatement2: 1 is a single
        // partition number and 3 TO 5 is a range.
        var truncate = Assert.IsType<CompoundStatement2>(unit.Statements[1]);
        Assert.Equal([TruncateItemType.PartitionNumberExpression, TruncateItemType.Range], truncate.Statements.Select(i => i.GetItemType()));

        // A SET of on/off options. The options are in Items, and the shared ON is in
        // VariableDesignator.
        var options = Assert.IsType<WrapperStatementNode>(unit.Statements[2]);
        Assert.Equal(SetType.OnOffItems, options.GetSetKind());
        Assert.Equal([SetOnOffItemType.NoCount, SetOnOffItemType.XactAbort], options.Items.Select(i => i.GetItemType()));
        Assert.Equal(OnOffType.On, options.VariableDesignator.GetOnOff());
        var assignment = Assert.IsType<WrapperStatementNode>(unit.Statements[3]);
        // The same node type serves a variable assignment, told apart by its SET kind and its
        // compound operator +=.
        Assert.Equal((SetType.LocalVarOperation, AssignmentOperatorType.AdditionAssignment), (assignment.GetSetKind(), assignment.GetAssignmentKind()));

        var add = Assert.IsType<AlterTableStatement3>(unit.Statements[4]);
        // The added column is the one constraint item. Its Options hold the name and the header
        // items.
        var column = Assert.Single(add.ConstraintItems).Options;
        // NOT NULL is the only header item; DEFAULT 0 is not counted among them (see the test
        // where DEFAULT comes first).
        Assert.Equal(("c1", AlterTableColumnDefinitionItemType.NotNull), (column.NameNode.Name, Assert.Single(column.HeaderItems).GetAlterItemType()));
        var drop = Assert.IsType<AlterTableStatement3>(unit.Statements[5]);
        // DROP COLUMN a, b gives one PartitionItems entry per column, with the column name first
        // in each entry's DropItems.
        Assert.Equal(["a", "b"], drop.PartitionItems.Select(i => i.DropItems[0].ObjectIdentifier.Name));
        var alter = Assert.IsType<AlterTableStatement3>(unit.Statements[6]);
        Assert.Equal(AlterTableType.AlterColumn, alter.GetAlterType());
        // The column name is in Storage.OldTypeNode, and DECIMAL(10,2) keeps its precision and
        // scale as the texts "10" and "2".
        Assert.Equal(("a", "10", "2"), (alter.Storage.OldTypeNode.Name, alter.Storage.PrecisionNode.GetName(), alter.Storage.ScaleNode.GetName()));
    }

    [Fact]
    public void ParseScript_reads_blocks_predicates_and_merge()
    {
        var unit = Parser.TSQL.Synapse.Api.ParseScript(
            "BEGIN TRY IF @x IS NOT NULL BEGIN SELECT 1; SELECT 2 END END TRY BEGIN CATCH ROLLBACK TRAN END CATCH;"
            + "MERGE INTO t USING s ON t.id = s.id WHEN MATCHED THEN UPDATE SET t.a = s.a "
            + "WHEN NOT MATCHED THEN INSERT (id, a) VALUES (s.id, s.a);");

        // The whole TRY...CATCH pair is one BlockStatement: the TRY body is in Body and the CATCH
        // body is in Handler.
        var tryCatch = Assert.IsType<BlockStatement>(unit.Statements[0]);
        var test = Assert.IsType<IfElseStatement>(Assert.Single(tryCatch.Body));
        // IS NOT NULL is a NotExpression2 with IsNegated true.
        Assert.True(Assert.IsType<NotExpression2>(test.Condition).IsNegated());
        // BEGIN SELECT 1; SELECT 2 END is a block holding the two statements.
        Assert.Equal(2, Assert.IsType<StatementBlock3>(test.ThenStatement).Statements.Count);
        // ROLLBACK TRAN in the CATCH part is read as a PrintStatement node, the same type that
        // carries a transaction name further below.
        Assert.IsType<PrintStatement>(Assert.Single(tryCatch.Handler));

        var merge = Assert.IsType<MergeStatement8>(unit.Statements[1]);
        // Two WHEN clauses, so two actions.
        Assert.Equal(2, merge.Actions.Count);
        // The first action (WHEN MATCHED) has one SET assignment, t.a = s.a: the target's name and
        // the value's name are both a.
        var update = Assert.IsType<AssignmentNode5>(Assert.Single(Assert.Single(merge.Actions[0].MatchedActions).Actions));
        Assert.Equal(("a", "a"), (update.Target.ObjectIdentifier.Name, Assert.IsType<FullyQualifiedNameNode>(update.Value).ObjectIdentifier.Name));
    }

    [Fact]
    public void SynapseBinder_lists_the_unresolved_columns_of_a_script()
    {
        const string sql = "CREATE TABLE dbo.orders (id INT NOT NULL, amount DECIMAL(10, 2));\n"
                         + "SELECT o.id, o.amount, discount FROM dbo.orders o WHERE o.id > 1;\n"
                         + "UPDATE dbo.orders SET amount = 0 WHERE idx = 2;";
        // The binder's input is the parsed unit, so the columns declared by CREATE TABLE are in
        // the same script as the queries that use them.
        var unit = Parser.TSQL.Synapse.Api.ParseScript(sql);
        var binder = new Parser.TSQL.Synapse.Binding.SynapseBinder();

        // Bind succeeds and suppresses nothing even though the script has unknown names; those
        // names are reported by GetUnresolvedReferences, not by Bind failing.
        Assert.True(binder.Bind(unit));
        Assert.Equal(0, binder.SuppressedBindFailures);
        // Each unresolved reference carries a Range into the original sql. Taking the Substring at
        // that Offset and Length gives the exact text it covers, which is how the expected tuples
        // below are built.
        var unresolved = binder.GetUnresolvedReferences(unit.Statements.Cast<Parser.Base.Interfaces.Ast.IStatement>().ToArray());

        // The declared table's columns (qualified, bare and in UPDATE) resolve; the unknown ones do not
        // (a bare one in UPDATE is named under the target table).
        Assert.Equal(
            [("discount", Parser.Base.Binding.InvalidReferenceType.Column, "discount"),
             ("dbo.orders.idx", Parser.Base.Binding.InvalidReferenceType.Column, "idx")],
            unresolved.Select(u => (u.Reference.ToString(), u.Type, sql.Substring(u.Range.Offset, u.Range.Length))));
    }

    [Fact]
    public void RefactorToFabricWarehouse_rewrites_unicode_columns_and_drops_distribution()
    {
        const string create = "CREATE TABLE dbo.t (id INT NOT NULL, name NVARCHAR(20)) WITH (DISTRIBUTION = HASH(id));";
        const string selects = "SELECT TOP 5 id FROM dbo.t;\nSELECT name FROM dbo.t;";
        // Transform takes script text and returns script text; the CREATE TABLE and the two
        // queries go in as one string.
        var ddl = Parser.TSQL.Synapse.Transformation.RefactorToFabricWarehouse.Transform(create + "\n" + selects);

        // The edits' keywords and comment marks are hidden strings, so the test checks where the edits
        // land: NVARCHAR(20) gets a type of twice the length put before it, the WITH clause is set aside
        // (its text kept), the other columns and the queries stay as written.
        var lines = ddl.Split('\n');
        // The CREATE TABLE is on the first line, because the script puts the line break only after
        // it.
        var table = lines[0];
        Assert.StartsWith("CREATE TABLE dbo.t (id INT NOT NULL, name ", table);
        // Cuts out the text between the unchanged prefix and the original NVARCHAR(20); the
        // inserted type must be in that span.
        var before = table[..table.IndexOf("NVARCHAR(20)")]["CREATE TABLE dbo.t (id INT NOT NULL, name ".Length..];
        // 40 is twice the declared length 20.
        Assert.Contains("40", before);
        Assert.Contains("WITH (DISTRIBUTION = HASH(id))", table);
        // The table line differs from the input even though the WITH text is still in it, so an
        // edit did happen.
        Assert.NotEqual(create, table);
        // Any blank lines the rewrite adds after the table are skipped. After that, the two
        // queries, TOP 5 included, come back exactly as written.
        Assert.Equal(selects, string.Join("\n", lines.Skip(1).SkipWhile(l => l.Trim().Length == 0)));
    }

    // a DECIMAL with no precision keeps the default precision 18 in the type put before it
    [Fact]
    public void RefactorToFabricWarehouse_gives_a_bare_decimal_its_default_precision()
    {
        // DECIMAL with no precision or scale.
        var ddl = Parser.TSQL.Synapse.Transformation.RefactorToFabricWarehouse.Transform("CREATE TABLE dbo.t (id INT NOT NULL, amount DECIMAL);");

        // Only the text before DECIMAL is searched, so the 18 must come from the inserted type.
        Assert.Contains("18", ddl[..ddl.IndexOf("DECIMAL")]);
    }
    [Fact]
    public void Readers_taken_from_the_sibling_parsers_fill_their_nodes()
    {
        // Parses the sql, then for each statement checks the statement itself first (Prepend, with
        // null when it is not a T) and then its descendants of type T. It returns the first match
        // and throws InvalidOperationException if there is none.
        static T Find<T>(string sql) where T : AstNode =>
            Parser.TSQL.Synapse.Api.ParseScript(sql).Statements.Cast<AstNode>()
                .SelectMany(s => s.GetAllChildrenRecursivelyOfType<T>().Prepend(s as T)).First(n => n != null);

        // window frame
        var frame = Find<RowRangeClause>("SELECT SUM(x) OVER (ORDER BY id ROWS BETWEEN UNBOUNDED PRECEDING AND CURRENT ROW) FROM t");
        // The ROWS frame of the OVER clause; its bound is read into BoundValue.
        Assert.Equal(RowRangeClauseType.Rows, frame.GetRangeType());
        Assert.NotNull(frame.BoundValue);

        // full-text table function and rowset function as table sources
        var fullText = Find<FullTextSearchNode>("SELECT * FROM FREETEXTTABLE(t, c, 'word') AS f");
        Assert.Equal(FullTextSearchFunctionType.FreeTextTable, fullText.GetFunctionType());
        // FREETEXTTABLE(t, c, 'word') keeps the one searched column, c.
        Assert.Equal("c", Assert.Single(fullText.Columns).ObjectIdentifier.Name);
        var rowset = Find<RowsetFunctionNode>("SELECT * FROM OPENQUERY(srv, 'select 1') AS q");
        // OPENQUERY's server and query text become a rowset function of type OpenQuery.
        Assert.Equal(RowsetFunctionLimitedType.OpenQuery, rowset.GetRowsetFunctionType());

        // external table columns and options, with the reject options in one item
        var external = Find<CreateExternalTableStatement>(
            "CREATE EXTERNAL TABLE dbo.e (id INT NOT NULL) WITH (LOCATION = '/x', DATA_SOURCE = ds, FILE_FORMAT = ff, REJECT_TYPE = VALUE, REJECT_VALUE = 5)");
        // The external table's single column definition keeps its name, id.
        Assert.Equal("id", Assert.IsType<ColumnDefinitionNode7>(Assert.Single(external.Columns)).Column.Name);
        var options = external.Options.Items.Cast<ExternalTableStatement>().ToList();
        // Five option assignments give four items, because REJECT_TYPE and REJECT_VALUE are merged
        // into one RejectOption item.
        Assert.Equal([ExternalTableOptionType.Location, ExternalTableOptionType.DataSource, ExternalTableOptionType.FileFormat, ExternalTableOptionType.RejectOption],
            options.Select(o => o.GetOption()));
        // The merged reject item holds both reject settings.
        Assert.Equal(2, options[3].Options.Count);

        // index options of ALTER INDEX ... SET
        var alterIndex = Find<AlterIndexStatement>("ALTER INDEX ix ON dbo.t SET (ALLOW_ROW_LOCKS = ON, COMPRESSION_DELAY = 10 MINUTES)");
        // ALLOW_ROW_LOCKS and COMPRESSION_DELAY with its MINUTES unit each give one option node,
        // in source order.
        Assert.Equal([SetIndexOptionType.AllowRowLocks, SetIndexOptionType.CompressionDelay],
            alterIndex.GetAllChildrenRecursivelyOfType<SetIndexOptionsNode>().Select(o => o.GetOptionType()));

        // GROUPING SETS as the whole GROUP BY and as one of its items
        var sets = Find<OptionListNode>("SELECT a, SUM(x) FROM t GROUP BY GROUPING SETS ((a), (a, b), ())");
        // The sets (a), (a, b) and () give member counts 1, 2 and 0: the empty set is kept with no
        // members.
        Assert.Equal([1, 2, 0], Assert.Single(sets.Items).Items.Select(i => i.Members.Count));
        // Here GROUPING SETS is one GROUP BY item next to the plain a. Find returns the first
        // CompositeNode, whose single item holds the two sets.
        var item = Find<CompositeNode>("SELECT a, SUM(x) FROM t GROUP BY a, GROUPING SETS ((a, b), (b))");
        Assert.Equal(2, Assert.Single(item.Items).Items.Count);

        // RIGHT, FIRST_VALUE ... OVER and ROLLBACK TRAN name, read by the readers the function dispatch names
        var right = Find<BinaryOperatorNode>("SELECT RIGHT(a, 2) FROM t");
        // RIGHT(a, 2) is read as a BinaryOperatorNode: the column a is the left operand and the
        // length 2 is the right one.
        Assert.Equal("a", Assert.IsType<FullyQualifiedNameNode>(right.LeftOperand).ObjectIdentifier.Name);
        Assert.IsType<NumericLiteral>(right.RightOperand);
        // In FIRST_VALUE(a) OVER (...), the argument is on Right and the OVER part is a
        // FourPartNode on Left.
        var firstValue = Find<ComparisonNode2>("SELECT FIRST_VALUE(a) OVER (ORDER BY b) FROM t");
        Assert.Equal("a", Assert.IsType<FullyQualifiedNameNode>(firstValue.Right).ObjectIdentifier.Name);
        Assert.IsType<FourPartNode>(firstValue.Left);
        // The transaction name t1 after ROLLBACK TRAN is in the Expression of the PrintStatement
        // node.
        Assert.Equal("t1", Assert.IsType<SimpleName>(Find<PrintStatement>("ROLLBACK TRAN t1").Expression).Name);

        // table hints
        var hints = Find<WithOptions>("SELECT * FROM t WITH (NOLOCK, INDEX(ix1, ix2), FORCESEEK)").Elements;
        // One hint per entry in the WITH list, in source order.
        Assert.Equal([TableHintType.NoLock, TableHintType.Index, TableHintType.ForceSeek], hints.Select(h => h.GetTableHintType()));
        // INDEX(ix1, ix2) keeps both index names.
        Assert.Equal(2, hints[1].FirstItems.Count);

        // CREATE RULE, CREATE SERVER ROLE, CREATE EXTERNAL RESOURCE POOL, REVERT, SAVE TRANSACTION
        var rule = Find<AssignmentNode7>("CREATE RULE r AS @v > 0");
        Assert.Equal("r", rule.Name.ObjectIdentifier.Name);
        Assert.IsType<BinaryExpression2>(rule.Argument);
        var role = Find<PairedExpressionNode>("CREATE SERVER ROLE r AUTHORIZATION o");
        // These direct casts throw InvalidCastException, not an assertion message, if a side is
        // not a SimpleName.
        Assert.Equal(("r", "o"), (((SimpleName) role.LeftExpression).Name, ((SimpleName) role.RightExpression).Name));
        var pool = Find<ListStatementNode2>("CREATE EXTERNAL RESOURCE POOL p WITH (MAX_CPU_PERCENT = 10)");
        Assert.Equal("p", ((SimpleName) pool.Target).Name);
        Assert.IsType<ResourcePoolItemNode2>(Assert.Single(pool.Items));
        // Four statements read by index. REVERT has no operands and becomes an EmptyStatementNode.
        var statements = Parser.TSQL.Synapse.Api.ParseScript("REVERT;\nSAVE TRAN t1;\nCHECKPOINT 10;\nCREATE ROLE r AUTHORIZATION o").Statements;
        Assert.IsType<EmptyStatementNode>(statements[0]);
        // SAVE TRAN keeps the name t1 as its single Child.
        Assert.Equal("t1", ((SimpleName) Assert.IsType<SingleChildStatement5>(statements[1]).Child).Name);
        // CHECKPOINT's numeric argument 10 is its Content.
        Assert.IsType<NumericLiteral>(Assert.IsType<CheckpointStatement>(statements[2]).Content);
        var dbRole = Assert.IsType<TwoBranchStatement>(statements[3]);
        // CREATE ROLE r AUTHORIZATION o: the role is in ThenStatement and the owner is in
        // ElseStatement.
        Assert.Equal(("r", "o"), (dbRole.ThenStatement.Name, dbRole.ElseStatement.Name));
    }

    [Fact]
    public void Full_text_predicates_and_openjson_reach_their_readers()
    {
        var statements = Parser.TSQL.Synapse.Api.ParseScript(
            "SELECT a FROM t WHERE FREETEXT(a, 'x') AND CONTAINS(b, 'y');\n"
            + "SELECT * FROM OPENJSON(@j) WITH (id INT '$.id') AS j").Statements;

        // The WHERE condition of the first statement, read through HavingClause.
        var where = Assert.IsType<SelectStatement>(statements[0]).SelectClause.Body.Query.HavingClause;
        // The AND keeps source order: FREETEXT on the left and CONTAINS on the right.
        var both = Assert.IsType<BinaryExpression2>(where.Expression);
        Assert.IsType<FreeTextFunctionNode>(both.Left);
        Assert.IsType<ContainsPredicate>(both.Right);
        // OPENJSON with its WITH schema is the one table source, and its source type says
        // OpenJson.
        var source = Assert.Single(Assert.IsType<SelectStatement>(statements[1]).SelectClause.Body.Query.GroupByClause.TableSources);
        Assert.Equal(TableSourceType.OpenJson, source.GetSourceType());
    }

    // an added column's DEFAULT may stand before NOT NULL
    [Fact]
    public void Alter_table_add_reads_a_default_before_not_null()
    {
        // DEFAULT 0 comes before NOT NULL here, the reverse of the ADD in the GRANT/TRUNCATE test.
        var unit = Parser.TSQL.Synapse.Api.ParseScript("ALTER TABLE dbo.c ADD flag BIT DEFAULT 0 NOT NULL");

        var column = Assert.Single(Assert.IsType<AlterTableStatement3>(Assert.Single(unit.Statements)).ConstraintItems).Options;
        // The default value is in OptionsNode, and NOT NULL is still the single header item, just
        // as when it comes first.
        Assert.IsType<NumericLiteral>(column.OptionsNode);
        Assert.Equal(AlterTableColumnDefinitionItemType.NotNull, Assert.Single(column.HeaderItems).GetAlterItemType());
    }

    // RAISERROR's severity and state may be numbers
    [Fact]
    public void ParseScript_reads_raiserror_with_a_numeric_severity_and_state()
    {
        var unit = Parser.TSQL.Synapse.Api.ParseScript("RAISERROR ('x', 16, 1) WITH NOWAIT");

        var raise = Assert.IsType<RaiseErrorStatement>(Assert.Single(unit.Statements));
        // Of the two numbers, 16 is read into State and 1 into Argument; both stay numeric
        // literals.
        Assert.Equal(("16", "1"), (Assert.IsType<NumericLiteral>(raise.State).GetName(), Assert.IsType<NumericLiteral>(raise.Argument).GetName()));
    }

    // An OPENXML source without WITH keeps its alias when printed
    [Fact]
    public void The_printers_keep_the_alias_of_an_openxml_source_without_a_with_clause()
    {
        // An OPENXML source with only an alias and no WITH clause.
        const string sql = "SELECT * FROM OPENXML(@i, '/r') AS zz";
        // The Synapse printer is a static call over IStatement.
        var synapse = Parser.TSQL.Synapse.StringOutput.ScriptStatements(
            Parser.TSQL.Synapse.Api.ParseScript(sql).Statements.Cast<Parser.Base.Interfaces.Ast.IStatement>());
        // The Fabric Warehouse side parses the same sql with its own parser and prints through an
        // instance printer over AstNode.
        var warehouse = new Parser.TSQL.FabricWarehouse.StringOutput().Script(
            Parser.TSQL.FabricWarehouse.Api.ParseScript(sql).Statements.Cast<Parser.Base.AstNode>());

        // Only checks that the alias appears somewhere, not where it appears.
        Assert.Contains("zz", synapse);
        Assert.Contains("zz", warehouse);
    }

    // OUTPUT ... INTO is written once, IDENTITY_INSERT's table and ON are apart
    [Theory]
    [InlineData("DELETE FROM dbo.t OUTPUT deleted.id INTO @x WHERE id = 1", "deleted#-322504098id", 1)]
    [InlineData("SET IDENTITY_INSERT dbo.t ON", "tSpaceON", 1)]
    public void The_printer_writes_output_into_and_identity_insert_as_read(string sql, string part, int count)
    {
        // Parses and prints each inline case with the Synapse printer.
        var text = Parser.TSQL.Synapse.StringOutput.ScriptStatements(
            Parser.TSQL.Synapse.Api.ParseScript(sql).Statements.Cast<Parser.Base.Interfaces.Ast.IStatement>());

        // Splitting on a fragment that occurs n times gives n + 1 pieces. For example, one
        // occurrence gives 2 pieces, so 2 - 1 = 1 matches the expected count and a repeated
        // fragment fails.
        Assert.Equal(count, text.Split(part).Length - 1);
    }
}
