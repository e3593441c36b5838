/*
 * Parses SQL Server scripts, and in one theory the other T-SQL dialects, and checks the shape of
 * the tree that comes back: node types, names, data types, nullability and constraint kinds.
 * Several tests go on to translate the statements with Api.AsOmni, return them with Api.FromOmni,
 * or read constraint metadata with GetMetadata. Errors are reported in two ways: the one-argument
 * ParseScript throws TranspilationException, while the overload with out parameters returns a
 * failed result and keeps the syntax errors on the unit. The members checked are named as the tree
 * exposes them, which need not match the SQL word: the FROM sources sit under GroupByClause and
 * the WHERE condition under HavingClause.
 */
using System.Linq;
using Parser.Base;
using Parser.TSQL.Base;
using Xunit;

namespace Parser.Tests;

// The SQL Server dialect: TSqlLexer2 + AlterStatementParser.
public class SqlServerTests
{
    [Fact]
    public void ParseScript_gives_a_create_table_with_its_columns_types_and_constraints()
    {
        // One table with a column primary key, a NULL column with a default, a CHECK column and a
        // named foreign key declared at table level.
        var unit = Parser.TSQL.SqlServer.Api.ParseScript(
            "CREATE TABLE dbo.Orders (\n"
            + "  Id INT NOT NULL PRIMARY KEY,\n"
            + "  CustomerId INT NOT NULL,\n"
            + "  Name NVARCHAR(100) NULL DEFAULT 'x',\n"
            + "  Amount DECIMAL(10, 2) CHECK (Amount > 0),\n"
            + "  CONSTRAINT FK_Orders_Customers FOREIGN KEY (CustomerId) REFERENCES dbo.Customers (Id)\n"
            + ");");

        // Assert.Single returns the only statement, and Assert.IsType returns it as
        // CreateTableStatement7.
        var table = Assert.IsType<CreateTableStatement7>(Assert.Single(unit.Statements));
        Assert.Equal(("dbo", "Orders"), (table.TableName.SchemaIdentifier.Name, table.TableName.ObjectIdentifier.Name));

        // GetColumns gives the columns in the order they were declared; the table-level foreign
        // key is not among them and comes from GetConstraints below.
        var columns = table.GetColumns();
        Assert.Equal(["Id", "CustomerId", "Name", "Amount"], columns.Select(c => c.Name.Name));
        Assert.Equal([DataType.Int, DataType.Int, DataType.NVarchar, DataType.Decimal], columns.Select(c => c.DataType.GetDataType()));
        // Amount names neither NULL nor NOT NULL, so it reads as NotSpecified, which is distinct
        // from an explicit NULL.
        Assert.Equal([NullabilityType.NotNull, NullabilityType.NotNull, NullabilityType.Null, NullabilityType.NotSpecified],
            columns.Select(c => c.GetNullability()));
        // DECIMAL(10, 2) keeps its precision and scale as names on FirstChild and SecondChild.
        Assert.Equal(("10", "2"), (columns[3].DataType.FirstChild.GetName(), columns[3].DataType.SecondChild.GetName()));

        // PRIMARY KEY is the only option on Id; NOT NULL is read as nullability, not as an option.
        Assert.Equal(ColumnConstraintType.PrimaryKey, Assert.Single(columns[0].Options).GetConstraintType());
        // Name's only option is its DEFAULT, and the default value sits under Reference.Option.
        var defaultValue = Assert.Single(columns[2].Options).Reference;
        // The literal's name keeps its quotes.
        Assert.Equal("'x'", Assert.IsType<QuotedStringLiteral>(defaultValue.Option).GetName());
        // The CHECK condition is reached through ConstraintName.Operand.
        var check = Assert.IsType<ColumnConstraint3>(Assert.Single(columns[3].Options));
        Assert.Equal(OperatorType.GreaterThan, Assert.IsType<BinaryExpression2>(check.ConstraintName.Operand).GetOperatorType());

        // The named foreign key is the only table-level constraint.
        var foreignKey = Assert.Single(table.GetConstraints());
        Assert.Equal(TableConstraintType.ForeignKey, foreignKey.GetConstraintType());
        // The constraint's own name is read from Expression.ObjectIdentifier.
        Assert.Equal("FK_Orders_Customers", foreignKey.Expression.ObjectIdentifier.Name);
        Assert.Equal("Customers", foreignKey.SecondOption.ReferencedTable.ObjectIdentifier.Name);
        // One local column, CustomerId, refers to one referenced column, Id.
        Assert.Equal(("CustomerId", "Id"), (Assert.Single(foreignKey.SecondOption.Columns).Name, Assert.Single(foreignKey.SecondOption.ReferencedColumns).Name));
    }

    [Fact]
    public void ParseScript_gives_a_select_with_a_join_and_an_insert_with_a_column_list()
    {
        // A join query and an insert in one script.
        var unit = Parser.TSQL.SqlServer.Api.ParseScript(
            "SELECT a.id, COUNT(*) FROM dbo.t1 a INNER JOIN t2 b ON a.id = b.id;\n"
            + "INSERT INTO dbo.t1 (id, name) VALUES (1, 'x');");

        Assert.Equal(2, unit.Statements.Count);
        var select = Assert.IsType<SelectStatement>(unit.Statements[0]);
        // The query body is reached through SelectClause.Body.Query.
        var query = select.SelectClause.Body.Query;
        // Each select item is an AssignmentNode2, and its Value holds the expression.
        var items = query.SelectClause.Nodes.Cast<AssignmentNode2>().Select(n => n.Value).ToList();
        // In a.id the alias sits in the SchemaIdentifier slot and the column in ObjectIdentifier.
        var column = Assert.IsType<FullyQualifiedNameNode>(items[0]);
        Assert.Equal(("a", "id"), (column.SchemaIdentifier.Name, column.ObjectIdentifier.Name));
        // COUNT(*) is read as a QueryOptionsNode: the function name is under Name, and its single
        // option has a SimpleNode operand for the star.
        var count = Assert.IsType<QueryOptionsNode>(items[1]);
        Assert.Equal("COUNT", count.Name.ObjectIdentifier.Name);
        Assert.IsType<SimpleNode>(Assert.Single(count.Options).Operand);

        // The FROM clause's single table source is reached through GroupByClause.TableSources, and
        // it holds the joined table.
        var join = Assert.Single(query.GroupByClause.TableSources).JoinedTable;
        Assert.Equal(TableJoinType.InnerJoin, join.Modifier.GetJoinType());
        var left = Assert.IsType<NamedObjectReference>(join.Left.TableReference);
        var right = Assert.IsType<NamedObjectReference>(join.Right.TableReference);
        Assert.Equal(("dbo", "t1", "a"), (left.Name.SchemaIdentifier.Name, left.Name.ObjectIdentifier.Name, left.Alias.Name));
        Assert.Equal(("t2", "b"), (right.Name.ObjectIdentifier.Name, right.Alias.Name));
        // The ON condition is the join's Target.
        var on = Assert.IsType<BinaryExpression2>(join.Target);
        Assert.Equal(OperatorType.Equality, on.GetOperatorType());

        var insert = Assert.IsType<InsertStatement>(unit.Statements[1]);
        Assert.Equal("t1", insert.TableName.ObjectIdentifier.Name);
        Assert.Equal(["id", "name"], insert.Columns.Select(c => c.ObjectIdentifier.Name));
        // One VALUES row with two entries, one for each listed column.
        Assert.Equal(2, Assert.Single(insert.Values).Entries.Count);
    }

    [Fact]
    public void ParseScript_of_a_malformed_script_gives_the_parser_error()
    {
        // The doubled comma in the column list makes the throwing overload raise
        // TranspilationException.
        Assert.Throws<TranspilationException>(() => Parser.TSQL.SqlServer.Api.ParseScript("CREATE TABLE t (id INT,, x);"));

        // This overload returns a result instead of throwing. The unit it gives out keeps the one
        // syntax error and the statement parsed before the fault.
        var result = Parser.TSQL.SqlServer.Api.ParseScript("SELECT 1; SELECT FROM WHERE;", out _, out var unit);
        Assert.True(result.Failed);
        Assert.Single(unit.SyntaxErrors);
        Assert.IsType<SelectStatement>(unit.Statements[0]);
    }

    [Fact]
    public void Is_null_tests_and_begin_end_blocks_parse_as_their_nodes()
    {
        // An IF with IS NOT NULL whose block holds a PRINT and a query filtered with IS NULL.
        var unit = Parser.TSQL.SqlServer.Api.ParseScript(
            "IF @x IS NOT NULL BEGIN PRINT 'a'; SELECT b FROM t WHERE c IS NULL; END");

        var ifElse = Assert.IsType<IfElseStatement>(Assert.Single(unit.Statements));
        // IS NOT NULL and IS NULL are both read as NotExpression2; only IsNegated tells them
        // apart, true here and false below.
        var notNull = Assert.IsType<NotExpression2>(ifElse.Condition);
        Assert.True(notNull.IsNegated());
        var block = Assert.IsType<StatementBlock3>(ifElse.ThenStatement);
        Assert.Equal(2, block.Statements.Count);
        // The WHERE condition is reached through HavingClause.
        var where = Assert.IsType<SelectStatement>(block.Statements[1]).SelectClause.Body.Query.HavingClause;
        Assert.False(Assert.IsType<NotExpression2>(where.Expression).IsNegated());
    }

    [Fact]
    public void GetMetadata_of_a_parsed_create_table_gives_its_key_and_check_constraints()
    {
        var unit = Parser.TSQL.SqlServer.Api.ParseScript(
            "CREATE TABLE dbo.o (id INT NOT NULL PRIMARY KEY, cid INT, qty INT CHECK (qty > 0), "
            + "CONSTRAINT fk FOREIGN KEY (cid) REFERENCES dbo.c (id));");

        // The metadata list holds the column constraints in column order (primary key, then
        // check), followed by the table-level foreign key.
        var metadata = Assert.IsType<CreateTableStatement7>(Assert.Single(unit.Statements)).GetMetadata();

        Assert.Equal([Meta.Model.ConstraintType.PrimaryKey, Meta.Model.ConstraintType.Check, Meta.Model.ConstraintType.ForeignKey],
            metadata.Select(d => d.Type));
        // A metadata column's ToString gives its bare name.
        Assert.Equal(["id"], metadata[0].PrimaryKeyColumns.Select(c => c.ToString()));
        Assert.NotNull(metadata[1].CheckConstraint);
        Assert.Equal("cid", Assert.Single(metadata[2].ForeignKeyColumns).ToString());
        Assert.Equal("id", Assert.Single(metadata[2].ReferencedColumns).ToString());
    }

    [Fact]
    public void AsOmni_gives_the_omni_statements_of_a_parsed_script()
    {
        var unit = Parser.TSQL.SqlServer.Api.ParseScript(
            "CREATE TABLE t (id INT IDENTITY(1, 1) NOT NULL, name NVARCHAR(20)); SELECT id FROM t;");

        // AsOmni gives one Omni statement for each parsed statement, in order.
        var omni = Parser.TSQL.SqlServer.Api.AsOmni(unit.Statements.Cast<Parser.TSQL.Base.Ast.Statement>());

        // The IDENTITY column still comes through as a plain item named id.
        var table = Assert.IsType<Parser.Omni.Ast.CreateTable>(omni[0]);
        Assert.Equal(["id", "name"], table.Items.Select(i => i.Column.Name.Name));
        Assert.IsType<Parser.Omni.Ast.Select>(omni[1]);
    }

    [Fact]
    public void Alter_table_add_constraint_gives_the_constraint_items_the_omni_converter_reads()
    {
        // An ALTER TABLE that adds a named foreign key with ON DELETE CASCADE.
        var unit = Parser.TSQL.SqlServer.Api.ParseScript(
            "ALTER TABLE dbo.o WITH CHECK ADD CONSTRAINT fk FOREIGN KEY (cid) REFERENCES dbo.c (id) ON DELETE CASCADE;");

        var alter = Assert.IsType<AlterTableStatement3>(Assert.Single(unit.Statements));
        Assert.Equal(AlterTableType.Add, alter.GetAlterType());
        // The constraint is the Definition of the single constraint item.
        var constraint = Assert.Single(alter.ConstraintItems).Definition;
        Assert.Equal(AlterTableConstraintType.ForeignKey, constraint.GetConstraintType());
        // The constraint's name is read from ColumnRef, the referenced table from ReferencedTable,
        // and CASCADE from GetDeleteAction.
        Assert.Equal(("fk", "c", ForeignKeyAction.Cascade), (constraint.ColumnRef.Name, constraint.ReferencedTable.ObjectIdentifier.Name, constraint.GetDeleteAction()));

        // A one-element collection expression passes just this statement to AsOmni.
        var omni = Assert.IsType<Parser.Omni.Ast.AlterTable>(Assert.Single(Parser.TSQL.SqlServer.Api.AsOmni([alter])));
        Assert.Equal("fk", Assert.Single(omni.Items).Constraint.Name.Name);
    }

    [Fact]
    public void Create_function_create_trigger_and_alter_table_add_column_give_their_parts()
    {
        // A function, a trigger and two ALTER TABLE statements, with GO lines between the first
        // three.
        var unit = Parser.TSQL.SqlServer.Api.ParseScript(
            "CREATE FUNCTION dbo.f (@a INT, @b NVARCHAR(10) = 'x') RETURNS INT WITH SCHEMABINDING AS\n"
            + "BEGIN DECLARE @r INT; SET @r = @a + 1; RETURN @r; END\nGO\n"
            + "CREATE TRIGGER dbo.tr ON dbo.t AFTER INSERT, UPDATE AS\n"
            + "BEGIN UPDATE dbo.t SET n = 1; INSERT INTO dbo.log (id) VALUES (1); END\nGO\n"
            + "ALTER TABLE dbo.t ADD c1 INT NOT NULL DEFAULT 0, c2 VARCHAR(20) NULL;\n"
            + "ALTER TABLE dbo.t ALTER COLUMN c2 VARCHAR(50) NOT NULL;");
        var statements = unit.Statements.Where(s => s is not PassThroughStatement).ToList(); // the GO separators

        var function = Assert.IsType<CreateFunctionStatement>(statements[0]);
        Assert.Equal(("dbo", "f"), (function.FunctionName.SchemaIdentifier.Name, function.FunctionName.ObjectIdentifier.Name));
        // Parameter names sit in Target and their types in Source.
        Assert.Equal(["@a", "@b"], function.Parameters.Select(p => p.Target.Name));
        Assert.Equal([DataType.Int, DataType.NVarchar], function.Parameters.Select(p => p.Source.GetDataType()));
        // @b's default 'x' is kept in Value.
        Assert.NotNull(function.Parameters[1].Value);
        Assert.Equal(DataType.Int, function.ReturnType.GetDataType());
        // WITH SCHEMABINDING is held as the single entry of ReturnColumns.
        Assert.Equal(FunctionOptionType.SchemaBinding, Assert.Single(function.ReturnColumns).GetOption());
        Assert.Equal(FunctionType.Block, function.GetFunctionType());
        // The function body's DECLARE, SET and RETURN are the three statements under
        // FunctionOptions.
        Assert.Equal(3, function.FunctionOptions.Statements.Count);

        var trigger = Assert.IsType<CreateTriggerStatement>(statements[1]);
        // The trigger's own name is under Name, and the table it fires on is under Owner.
        Assert.Equal(("tr", "t"), (trigger.Name.ObjectIdentifier.Name, trigger.Owner.ObjectIdentifier.Name));
        Assert.Equal(TriggerType.After, trigger.GetTriggerType());
        // The events keep the order in which they were written.
        Assert.Equal([TriggerEventType.Insert, TriggerEventType.Update], trigger.Attributes.Select(e => e.GetEventType()));
        Assert.IsType<UpdateStatement2>(trigger.BodyStatements[0]);
        Assert.IsType<InsertStatement>(trigger.BodyStatements[1]);

        var add = Assert.IsType<AlterTableStatement3>(statements[2]);
        Assert.Equal(AlterTableType.Add, add.GetAlterType());
        // Each added column's definition is the Options of one constraint item.
        var columns = add.ConstraintItems.Select(i => i.Options).ToList();
        Assert.Equal(["c1", "c2"], columns.Select(c => c.NameNode.Name));
        // c1's header items follow the written order, NOT NULL then DEFAULT.
        Assert.Equal([AlterTableColumnDefinitionItemType.NotNull, AlterTableColumnDefinitionItemType.Default],
            columns[0].HeaderItems.Select(i => i.GetAlterItemType()));
        // In Omni the default is c1's only column attribute.
        var omni = Assert.IsType<Parser.Omni.Ast.AlterTable>(Assert.Single(Parser.TSQL.SqlServer.Api.AsOmni([add])));
        Assert.Equal(["c1", "c2"], omni.Items.Select(i => i.Column.Name.Name));
        Assert.Equal(Parser.Omni.ColumnAttributeType.Default, Assert.Single(omni.Items[0].Column.Attributes).Type);

        var alter = Assert.IsType<AlterTableStatement3>(statements[3]);
        Assert.Equal(AlterTableType.AlterColumn, alter.GetAlterType());
        // ALTER COLUMN keeps the column name in Storage.OldTypeNode and the length 50 in
        // Storage.PrecisionNode.
        Assert.Equal(("c2", "50"), (alter.Storage.OldTypeNode.Name, alter.Storage.PrecisionNode.GetName()));
    }

    [Fact]
    public void Alter_table_check_constraint_and_disable_trigger_give_their_alter_types()
    {
        // NOCHECK CONSTRAINT ALL and DISABLE TRIGGER with two trigger names.
        var unit = Parser.TSQL.SqlServer.Api.ParseScript(
            "ALTER TABLE t NOCHECK CONSTRAINT ALL; ALTER TABLE dbo.t DISABLE TRIGGER tr1, tr2;");

        var noCheck = Assert.IsType<AlterTableStatement3>(unit.Statements[0]);
        // NOCHECK reads as a Constraint alter whose check is suppressed.
        Assert.Equal((AlterTableType.Constraint, true), (noCheck.GetAlterType(), noCheck.IsCheckSuppressed()));
        var disable = Assert.IsType<AlterTableStatement3>(unit.Statements[1]);
        Assert.Equal(AlterTableType.DisableTrigger, disable.GetAlterType());
        // The disabled trigger names are listed in ColumnItems.
        Assert.Equal(["tr1", "tr2"], disable.ColumnItems.Select(n => n.Name));

        var omni = Parser.TSQL.SqlServer.Api.AsOmni([noCheck, disable]);
        // In Omni the second statement is a DisableTrigger whose object is the table t, without
        // its schema.
        Assert.Equal("t", Assert.IsType<Parser.Omni.Ast.DisableTrigger>(omni[1]).OnObject.Obj.Name);
    }

    [Fact]
    public void Readers_under_other_names_fill_their_nodes()
    {
        // Four statements that the parser reads into nodes whose names do not match the SQL.
        var statements = Parser.TSQL.SqlServer.Api.ParseScript(
            "SELECT CHARINDEX('a', c, 2) FROM t;\nCREATE SERVER ROLE r AUTHORIZATION o;\nCHECKPOINT 10;\n"
            + "SELECT * FROM OPENJSON(@j) WITH (id INT) AS j").Statements;

        // CHARINDEX is read as a ChildFiveNode: First holds the quoted 'a', and Fifth holds the
        // start position 2.
        var charIndex = Assert.Single(statements[0].GetAllChildrenRecursivelyOfType<ChildFiveNode>());
        Assert.IsType<QuotedStringLiteral>(charIndex.First);
        Assert.IsType<NumericLiteral>(charIndex.Fifth);
        // CREATE SERVER ROLE is read as a PairedExpressionNode, with the role on the left and the
        // AUTHORIZATION owner on the right.
        var role = Assert.IsType<PairedExpressionNode>(statements[1]);
        Assert.Equal(("r", "o"), (((SimpleName) role.LeftExpression).Name, ((SimpleName) role.RightExpression).Name));
        Assert.IsType<NumericLiteral>(Assert.IsType<CheckpointStatement>(statements[2]).Content);
        // OPENJSON reaches its own branch of the table source reader, not the rowset reader
        var source = Assert.Single(Assert.IsType<SelectStatement>(statements[3]).SelectClause.Body.Query.GroupByClause.TableSources);
        // GetSourceType tells the OPENJSON source apart from other table sources.
        Assert.Equal(TableSourceType.OpenJson, source.GetSourceType());
    }

    [Fact]
    public void Alter_table_add_check_keeps_the_condition_the_printer_prints()
    {
        // No semicolon, and a named CHECK constraint added through ALTER TABLE.
        var unit = Parser.TSQL.SqlServer.Api.ParseScript("ALTER TABLE dbo.o ADD CONSTRAINT ck CHECK (qty > 0)");

        var constraint = Assert.Single(Assert.IsType<AlterTableStatement3>(Assert.Single(unit.Statements)).ConstraintItems).Definition;
        // The CHECK condition is kept in DefaultExpression.
        Assert.Equal(OperatorType.GreaterThan, Assert.IsType<BinaryExpression2>(constraint.DefaultExpression).GetOperatorType());
        // The printed text has the parenthesis directly before the condition's first column.
        Assert.Contains("(qty", new Parser.TSQL.SqlServer.StringOutput().Script(unit.Statements.Cast<AstNode>()));
    }

    [Fact]
    public void A_view_whose_query_ends_at_a_table_keeps_with_check_option()
    {
        // WITH CHECK OPTION comes right after the table the view selects from.
        var unit = Parser.TSQL.SqlServer.Api.ParseScript("CREATE VIEW v1 AS SELECT id FROM t1 WITH CHECK OPTION");

        Assert.True(Assert.IsType<CreateViewStatement3>(Assert.Single(unit.Statements)).GetIsWithCheck());
    }

    // NO MINVALUE, NO MAXVALUE, NO CACHE and NO CYCLE are sequence options too
    [Fact]
    public void Create_sequence_reads_the_no_options()
    {
        var unit = Parser.TSQL.SqlServer.Api.ParseScript(
            "CREATE SEQUENCE dbo.s START WITH 1 INCREMENT BY 1 NO MINVALUE NO MAXVALUE NO CACHE NO CYCLE;\nSELECT NEXT VALUE FOR dbo.s;");

        // Besides not throwing, the parse records no syntax errors.
        Assert.Empty(unit.SyntaxErrors);
        var sequence = Assert.IsType<CreateSequenceStatement2>(unit.Statements[0]);
        // The sequence options come back in the order they were written.
        Assert.Equal(
            [SequenceItemType.StartWith, SequenceItemType.Increment, SequenceItemType.NoMinValue, SequenceItemType.NoMaxValue, SequenceItemType.NoCache, SequenceItemType.NoCycle],
            sequence.OptionList.Select(o => o.GetItemKind()));
    }

    // a column's DEFAULT may stand before NOT NULL, bare or in parentheses, also in ALTER TABLE ADD
    [Fact]
    public void Create_table_reads_a_default_before_not_null()
    {
        // Two DEFAULT forms before NOT NULL in CREATE TABLE, and one more in ALTER TABLE ADD.
        var unit = Parser.TSQL.SqlServer.Api.ParseScript("CREATE TABLE dbo.c (flag BIT DEFAULT 0 NOT NULL, code INT DEFAULT (0) NOT NULL);\n"
            + "ALTER TABLE dbo.c ADD f2 BIT DEFAULT 0 NOT NULL;");

        var columns = Assert.IsType<CreateTableStatement7>(unit.Statements[0]).GetColumns();
        // Both columns read as NOT NULL even though DEFAULT comes first.
        Assert.Equal([NullabilityType.NotNull, NullabilityType.NotNull], columns.Select(c => c.GetNullability()));
        // flag's bare DEFAULT 0 is its only option, holding a numeric literal.
        Assert.IsType<NumericLiteral>(Assert.Single(columns[0].Options).Reference.Option);
        var added = Assert.Single(Assert.IsType<AlterTableStatement3>(unit.Statements[1]).ConstraintItems).Options;
        // The ALTER column's header items keep the written order: DEFAULT, then NOT NULL.
        Assert.Equal([AlterTableColumnDefinitionItemType.Default, AlterTableColumnDefinitionItemType.NotNull], added.HeaderItems.Select(i => i.GetAlterItemType()));
    }

    // the column form of FOREIGN KEY has no column list
    [Fact]
    public void Create_table_reads_a_column_foreign_key()
    {
        // A named foreign key written on the column itself, with no local column list.
        var unit = Parser.TSQL.SqlServer.Api.ParseScript("CREATE TABLE dbo.b (a_id INT CONSTRAINT fk FOREIGN KEY REFERENCES dbo.a(id))");

        var column = Assert.Single(Assert.IsType<CreateTableStatement7>(Assert.Single(unit.Statements)).GetColumns());
        var constraint = Assert.IsType<ColumnConstraint3>(Assert.Single(column.Options));
        // The constraint's name is read from Expression.
        Assert.Equal(("fk", ColumnConstraintType.ForeignKey), (constraint.Expression.ObjectIdentifier.Name, constraint.GetConstraintType()));
        // The referenced table and its single column are read from CheckExpression.
        Assert.Equal(("a", "id"), (constraint.CheckExpression.ReferencedTable.ObjectIdentifier.Name, Assert.Single(constraint.CheckExpression.ReferencedColumns).Name));
    }

    // a column REFERENCES with no column list goes to Omni with no referenced column,
    // and back with an empty referenced column list
    [Fact]
    public void AsOmni_gives_a_column_reference_without_a_column_list()
    {
        // REFERENCES names only the table.
        var unit = Parser.TSQL.SqlServer.Api.ParseScript("CREATE TABLE dbo.b (a_id INT REFERENCES dbo.a)");

        var omni = Parser.TSQL.SqlServer.Api.AsOmni(unit.Statements.Cast<Parser.TSQL.Base.Ast.Statement>());
        var references = Assert.Single(Assert.IsType<Parser.Omni.Ast.CreateTable>(Assert.Single(omni)).Columns[0].Constraints).References;
        // The Omni reference has the table a and a null ReferencedColumn.
        Assert.Equal(("a", null), (references.ReferencedTable.Obj.Name, references.ReferencedColumn));
        var back = Assert.Single(Assert.IsType<CreateTableStatement7>(Assert.Single(Parser.TSQL.SqlServer.Api.FromOmni(omni).Statements)).GetColumns());
        var foreignKey = Assert.IsType<ColumnConstraint3>(Assert.Single(back.Options)).CheckExpression;
        // Back from Omni, the referenced column list is empty rather than missing.
        Assert.Equal(("a", 0), (foreignKey.ReferencedTable.ObjectIdentifier.Name, foreignKey.ReferencedColumns.Count));
    }

    // A join in two pairs of parentheses keeps its join
    [Theory]
    [InlineData("SqlServer")]
    [InlineData("Sybase")]
    [InlineData("Fabric")]
    [InlineData("Synapse")]
    public void A_doubly_parenthesized_join_keeps_its_join(string dialect)
    {
        // The join is wrapped in two pairs of parentheses.
        const string sql = "SELECT t1.id FROM ((t1 JOIN t2 ON t1.id = t2.id))";
        // Any dialect name other than the first three falls to the Synapse parser.
        BaseCompilationUnit unit = dialect switch
        {
            "SqlServer" => Parser.TSQL.SqlServer.Api.ParseScript(sql),
            "Sybase" => Parser.TSQL.Sybase.Api.ParseScript(sql),
            "Fabric" => Parser.TSQL.FabricWarehouse.Api.ParseScript(sql),
            _ => Parser.TSQL.Synapse.Api.ParseScript(sql),
        };

        // Across the whole unit, exactly one table source reads as a parenthesized joined table,
        // even though the join has two pairs of parentheses.
        var wrapped = Assert.Single(unit.GetAllChildrenRecursivelyOfType<TableSourceNode>(),
            t => t.GetSourceType() == TableSourceType.ParenthesizedJoinedTable);
        // If OperandTable or Right were null, the null-conditional chain would hand null to IsType
        // and the test would fail there.
        Assert.Equal("t2", Assert.IsType<NamedObjectReference>(wrapped.OperandTable?.Right?.TableReference).Name.ObjectIdentifier.Name);
    }

    [Fact]
    public void The_parser_error_gives_the_line_of_the_fault()
    {
        // The fault is on the second line of the script.
        var error = Assert.Throws<TranspilationException>(() => Parser.TSQL.SqlServer.Api.ParseScript("SELECT 1;\nSELECT FROM WHERE;"));

        // The message names the line counted from 1.
        Assert.Contains("Line 2 :", error.Message);
    }

    // The data generator reads these bounds: a strict bound on another column, and length bounds
    // joined by AND.
    [Fact]
    public void GetMetadata_keeps_a_strict_column_bound_and_the_length_bounds_of_check_constraints()
    {
        // A length CHECK on code and a named table CHECK that bounds b by a and c.
        var unit = Parser.TSQL.SqlServer.Api.ParseScript("CREATE TABLE dbo.o (a INT, b INT, c INT, "
            + "code VARCHAR(9) CHECK (LEN(code) >= 2 AND LEN(code) <= 5), CONSTRAINT ck CHECK (b > a AND b <= c));");

        // No key constraints are declared, so the metadata holds just the two checks, the column
        // one first.
        var checks = Assert.IsType<CreateTableStatement7>(Assert.Single(unit.Statements)).GetMetadata().Select(d => d.CheckConstraint).ToArray();

        // LEN(code) >= 2 AND LEN(code) <= 5 gives MinLength 2 and MaxLength 5.
        Assert.Equal((2, 5), (checks[0].MinLength, checks[0].MaxLength));
        // b > a AND b <= c gives column b, lower bound a with offset 1 because > is strict, and
        // upper bound c.
        Assert.Equal(("b", "a", 1, "c"), (checks[1].ColumnName.ToString(), checks[1].MinColumnRef, checks[1].MinColumnRefOffsetDays, checks[1].MaxColumnRef));
    }

    [Fact]
    public void A_create_database_keeps_its_data_and_log_file_specs()
    {
        // Two data file specs, a LOG ON spec and a collation.
        var unit = Parser.TSQL.SqlServer.Api.ParseScript(
            "CREATE DATABASE d1 ON (NAME = d1_dat, FILENAME = 'd1.mdf'), (NAME = d1_b, FILENAME = 'd1b.ndf') LOG ON (NAME = d1_log, FILENAME = 'd1.ldf') COLLATE Latin1_General_CI_AS;");

        // CREATE DATABASE is read as an ExecuteStatement: the two data files go to Clauses, and
        // the LOG ON part is the single entry of OptionClauses.
        var database = Assert.IsType<ExecuteStatement>(Assert.Single(unit.Statements));
        Assert.Equal(2, database.Clauses.Count);
        Assert.Single(database.OptionClauses);
    }

    // a DECIMAL with no precision maps to NUMERIC with the default precision 18
    [Fact]
    public void MapToSupportedType_gives_a_bare_decimal_its_default_precision()
    {
        var unit = Parser.TSQL.SqlServer.Api.ParseScript("CREATE TABLE dbo.t (amount DECIMAL)");

        // The type specifier of the only column is passed to the mapper.
        var mapped = DataTypeMapper2.MapToSupportedType(Assert.IsType<DataTypeSpecifier>(Assert.IsType<CreateTableStatement7>(Assert.Single(unit.Statements)).GetColumns()[0].DataType));
        // Besides precision "18", the mapped type gets scale "0"; both are read as names from
        // FirstChild and SecondChild.
        Assert.Equal((DataType.Numeric, "18", "0"), (mapped.GetDataType(), mapped.FirstChild.GetName(), mapped.SecondChild.GetName()));
    }
}
