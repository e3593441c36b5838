/*
 * Exercises the Teradata binder end to end. Each test parses a script and binds it through
 * ParseAndBind, which fails the test unless binding succeeds with no suppressed failures, and then
 * checks what the binder reports. Unresolved-reference tests compare each reported name, its kind
 * and the source text its range covers. Rename tests pass the bound statements with mapping rules
 * to MappedRename, or splice new text with SqlRefactoring.Apply, and compare the rewritten script.
 * Binding must run before any query of references or any rename.
 */
using System.Linq;
using Meta;
using MetaAdapter.Dbs.Postgres;
using MetaAdapter.Dbs.Teradata;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;
using Parser.Teradata.Binding;
using Xunit;

namespace Parser.Tests;

// Binding and renaming on Teradata scripts, the dialect whose parser is built.
public class BindingTests
{
    /// <summary>
    /// Declares db1.orders with columns id and amount and is prefixed to most scripts so later
    /// statements have a table to resolve against; the trailing newline starts the next statement
    /// on its own line.
    /// </summary>
    private const string Orders = "CREATE TABLE db1.orders (id INTEGER, amount DECIMAL(10,2)) PRIMARY INDEX (id);\n";

    /// <summary>
    /// Parses with the Teradata parser and binds the whole unit, asserting both that Bind returns
    /// true and that no bind failure was suppressed, so every test starts from a fully bound unit;
    /// the binder is returned as well because unresolved references and renames are read from it.
    /// </summary>
    private static (BaseCompilationUnit Unit, TeradataBinder Binder) ParseAndBind(string sql)
    {
        var unit = Parser.Teradata.Api.ParseScript(sql);
        var binder = new TeradataBinder();
        Assert.True(binder.Bind(unit));
        Assert.Equal(0, binder.SuppressedBindFailures);
        return (unit, binder);
    }

    /// <summary>
    /// Casts the unit's statements to IStatement and copies them into an array, the form
    /// GetUnresolvedReferences and MappedRename take.
    /// </summary>
    private static IStatement[] Statements(BaseCompilationUnit unit) => unit.Statements.Cast<IStatement>().ToArray();

    [Fact]
    public void Bind_lists_the_names_no_declaration_resolves()
    {
        const string sql = Orders
                         + "SELECT o.id, SUM(o.amount), discount FROM db1.orders o WHERE o.id > 1 GROUP BY o.id;\n"
                         + "UPDATE db1.orders SET amount = 0 WHERE id = 2;";
        var (unit, binder) = ParseAndBind(sql);

        var unresolved = binder.GetUnresolvedReferences(Statements(unit));

        // The bare column is attributed to the only table source in scope, the alias o.
        var missing = Assert.Single(unresolved);
        // Only discount misses: o.id and o.amount resolve against the declared columns, and the
        // unqualified id and amount in the UPDATE resolve against db1.orders.
        Assert.Equal(("o.discount", InvalidReferenceType.Column), (missing.Reference.ToString(), missing.Type));
        Assert.Equal("discount", sql.Substring(missing.Range.Offset, missing.Range.Length));
    }

    [Fact]
    public void An_unknown_table_is_reported_once_for_its_whole_name_and_a_later_declaration_resolves_an_earlier_use()
    {
        // The first SELECT uses db1.orders before the CREATE TABLE that declares it, yet nothing
        // is reported for it, so declarations are taken from the whole script and not only from
        // statements before the use.
        const string sql = "SELECT id FROM db1.orders;\n" + Orders + "DELETE FROM db1.nothere WHERE 1 = 1;";
        var (unit, binder) = ParseAndBind(sql);

        var unresolved = binder.GetUnresolvedReferences(Statements(unit));

        var missing = Assert.Single(unresolved);
        // The two-part name comes back as a single entry of kind Reference, not one per part, and
        // its range spans both parts including the dot.
        Assert.Equal(("db1.nothere", InvalidReferenceType.Reference), (missing.Reference.ToString(), missing.Type));
        Assert.Equal("db1.nothere", sql.Substring(missing.Range.Offset, missing.Range.Length));
    }

    // the names inside an EXISTS subquery are bound in the subquery's own scope
    [Fact]
    public void Bind_reaches_the_names_inside_an_exists_subquery()
    {
        // Inside EXISTS, p is the inner alias and o the outer one; only p.nothere is reported, so
        // o.id resolves through the enclosing scope.
        const string sql = Orders + "SELECT id FROM db1.orders o WHERE EXISTS (SELECT 1 FROM db1.orders p WHERE p.nothere = o.id);";
        var (unit, binder) = ParseAndBind(sql);

        var missing = Assert.Single(binder.GetUnresolvedReferences(Statements(unit)));

        Assert.Equal(("p.nothere", InvalidReferenceType.Column), (missing.Reference.ToString(), missing.Type));
    }

    // the fallback for a bare name passes over data set columns in the enclosing scopes too
    [Fact]
    public void FindExcludingTypes_skips_an_excluded_declaration_of_a_parent_scope()
    {
        // A root scope with no parent; Enter makes a child scope, so the lookup below starts one
        // level down and has to climb to the root.
        var root = new Scope(null, null, new Parser.Teradata.TeradataSemanticSqlEngine());
        root.Declare("x", ContextType.DataSetColumn);
        // The same name is declared twice with different context types; the lookup must pass over
        // the DataSetColumn entry and return this Table entry, which Assert.Same checks by
        // reference.
        var table = root.Declare("x", ContextType.Table);

        Assert.Same(table, root.Enter().FindExcludingTypes(new FullyQualifiedName("x"), [ContextType.DataSetColumn]));
    }

    [Fact]
    public void MappedRename_renames_a_table_by_the_table_mapping_rule_and_leaves_unknown_tables()
    {
        const string sql = Orders + "SELECT id FROM db1.orders WHERE id = 1;\nSELECT a FROM db1.nothere;";
        var (unit, binder) = ParseAndBind(sql);
        // TableRules maps the bare table name orders to order_hdr while SchemaRules is empty, so
        // the expected text keeps db1 and only the table part changes.
        var rules = new MappingRules
        {
            SourceDatabase = new TeradataDatabase(new ConnInfo(EngineType.Teradata) { Database = "db1" }),
            TargetDatabase = new PostgresDatabase(new ConnInfo(EngineType.Postgres)),
            TableMapping = "orders=order_hdr",
            TableRules = new() { ["orders"] = "order_hdr" },
            SchemaRules = new(),
        };

        // This overload also reports through hasChanges whether anything was renamed; db1.nothere
        // matches no rule and stays as written.
        var text = binder.MappedRename(sql, out var hasChanges, Statements(unit), rules);

        Assert.True(hasChanges);
        Assert.Equal(sql.Replace("db1.orders", "db1.order_hdr"), text);
    }

    [Fact]
    public void MappedRename_by_an_object_mapping_renames_the_table_and_its_listed_column()
    {
        const string sql = Orders + "UPDATE db1.orders SET amount = 0 WHERE id = 2;";
        var (unit, binder) = ParseAndBind(sql);
        var mapping = new RenameMapping
        {
            Objects =
            [
                new ObjectRenameMapping
                {
                    // Maps db1.orders to sales.order_hdr as a table and renames its column id to
                    // order_id; amount is not listed, so it keeps its name.
                    Name = new ObjectName("db1", "orders"),
                    TargetName = new ObjectName("sales", "order_hdr"),
                    Type = ContextType.Table,
                    Items = [new ItemRenameMapping { Name = "id", TargetName = "order_id" }],
                },
            ],
        };

        // The expected text shows the column rename in the declaration, in the PRIMARY INDEX list
        // and in the unqualified WHERE id of the UPDATE, since each is bound to the mapped table.
        var text = binder.MappedRename(sql, Statements(unit), mapping);

        Assert.Equal(
            "CREATE TABLE sales.order_hdr (order_id INTEGER, amount DECIMAL(10,2)) PRIMARY INDEX (order_id);\n"
            + "UPDATE sales.order_hdr SET amount = 0 WHERE order_id = 2;",
            text);
    }

    [Fact]
    public void SqlRefactoring_Apply_splices_new_names_at_the_bound_references_and_the_script_prints_back()
    {
        const string sql = Orders + "INSERT INTO db1.orders (id, amount) VALUES (1, 2);\nSELECT id FROM db1.orders;";
        var (unit, _) = ParseAndBind(sql);
        var table = new FullyQualifiedName("db1", "orders");
        // Collects every full-name node whose bound end reference is db1.orders and pairs it with
        // the new text and the node's source range; the null-conditional access passes over names
        // with no bound reference.
        var replacements = unit.Statements
            .SelectMany(s => s.GetAllChildrenRecursivelyWhere(n => n is IFullName f && f.Info?.EndReference?.Name == table))
            .Select(n => ("sales.order_hdr", n.TextRange));

        var text = Parser.TSQL.SqlServer.Transformation.SqlRefactoring.Apply(sql, replacements);

        // ReEmit reparses and prints the spliced text, which is why the expected CREATE TABLE
        // shows INT and NUMERIC(10, 2) where the source wrote INTEGER and DECIMAL(10,2).
        Assert.Equal(
            "CREATE TABLE sales.order_hdr (id INT, amount NUMERIC(10, 2)) PRIMARY INDEX (id);\n"
            + "INSERT INTO sales.order_hdr (id, amount) VALUES (1, 2);\n"
            + "SELECT id FROM sales.order_hdr;",
            Parser.Teradata.Api.ReEmit(text));
    }
}
