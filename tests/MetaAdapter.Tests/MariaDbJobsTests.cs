/*
 * Runs against a live MariaDB server. Each test creates a parent and a child table under a random
 * prefix, joins them with a foreign key, puts an index on amount and seeds one parent row;
 * afterwards both tables are dropped. The tests act through Creator.NewDatabase and check results
 * over a separate MySqlConnector connection built from Admin, so they see committed server state.
 * The cases cover metadata loading, the bulk loader, foreign key statements, transactions and bit
 * literals.
 */
using Meta;
using Meta.Interfaces;
using Meta.Loader;
using Meta.Writer;
using MetaAdapter.Dbs.MariaDb;
using MySqlConnector;
using Xunit;

namespace MetaAdapter.Tests;

/// <summary>The jobs of the MariaDB adapter, against the server on 127.0.0.1:3306 (database fc_test).</summary>
public sealed class MariaDbJobsTests : IDisposable
{
    /// <summary>
    /// AllowLoadLocalInfile is the MySqlConnector option that permits LOAD DATA LOCAL INFILE from
    /// the client side.
    /// </summary>
    private const string Admin = "Server=127.0.0.1;Port=3306;User ID=fc;Password=fc;Database=fc_test;AllowLoadLocalInfile=true";
    /// <summary>
    /// Eight hex characters of a new GUID behind a letter, so names start with a letter and each
    /// test instance uses distinct tables.
    /// </summary>
    private readonly string _prefix = "t" + Guid.NewGuid().ToString("N")[..8];

    public MariaDbJobsTests() => Exec($"""
        create table {_prefix}_parent (id int primary key, name varchar(40) not null);
        create table {_prefix}_child (id bigint primary key, parent_id int, amount decimal(10,2), index ix_{_prefix}_amount (amount),
            constraint fk_{_prefix} foreign key (parent_id) references {_prefix}_parent(id));
        insert into {_prefix}_parent values (1, 'one');
        """);

    /// <summary>
    /// The child table is dropped first because its foreign key references the parent.
    /// </summary>
    public void Dispose() => Exec($"drop table {_prefix}_child; drop table {_prefix}_parent;");

    private static void Exec(string sql)
    {
        using var conn = new MySqlConnection(Admin);
        conn.Open();
        using var cmd = new MySqlCommand(sql, conn);
        cmd.ExecuteNonQuery();
    }

    private static IDatabase Connect()
    {
        var db = Creator.NewDatabase(new ConnInfo(EngineType.MariaDB) { Server = "127.0.0.1", Port = 3306, Username = "fc", Password = "fc", Database = "fc_test" });
        db.Connect();
        return db;
    }

    [Fact]
    public void Loads_tables_columns_indexes_and_foreign_keys()
    {
        var db = Connect();
        Assert.True(db.Connected);
        db.FetchTables(false);
        db.FetchAllTableColumnsAtOnce();
        db.FetchAllIndexesAtOnce();
        db.FetchAllConstraintsAtOnce();

        // The table may be listed with the database name as its schema or with no schema, so both
        // lookups are tried.
        var child = db.FindTable(new QualifiedName("fc_test", $"{_prefix}_child")) ?? db.FindTable($"{_prefix}_child");
        Assert.NotNull(child);
        Assert.Equal(["id", "parent_id", "amount"], child.Columns.Select(c => c.Name));
        Assert.Equal(ColumnType.DECIMAL, child.FindColumn("amount").DataType.ColumnType);
        Assert.Contains(child.Indexes, i => i.Name == $"ix_{_prefix}_amount");
        Assert.Equal($"{_prefix}_parent", Assert.Single(child.ForeignKeys).ForeignTableName.Name);
    }

    [Fact]
    public async Task Writes_rows_with_the_bulk_loader()
    {
        var db = Connect();
        db.FetchTables(false);
        var parent = db.FindTable($"{_prefix}_parent");
        db.FetchSingleTableColumns(parent, false);
        var columns = parent.Columns.Select(c => new LoaderColumnInfo(c)).ToArray();
        var source = new System.Data.DataTable();
        source.Columns.Add("id", typeof(int));
        source.Columns.Add("name", typeof(string));
        source.Rows.Add(2, "two");
        source.Rows.Add(3, "three");

        using var loader = db.NewBulkLoader(new BulkLoaderSettings { TableName = parent.Name, SourceColumns = columns, TargetColumns = columns });
        await loader.WriteToServer(source.CreateDataReader(), CancellationToken.None);

        // RecordsCopied counts only the two loaded rows; the table total of 3 also includes the
        // seeded row.
        Assert.Equal(2L, loader.RecordsCopied);
        Assert.Equal(3L, await db.GetTableRecordCountAsync(parent.Name));
    }

    [Fact]
    public void Creates_a_foreign_key_from_its_statement()
    {
        var db = Connect();
        db.FetchTables(false);
        var child = db.FindTable($"{_prefix}_child");
        db.FetchAllConstraintsAtOnce();
        var fk = Assert.Single(child.ForeignKeys);
        // The delete action is changed on the fetched model and the existing constraint is dropped
        // on the server, so the first statement ForeignKeySql returns recreates it with CASCADE.
        fk.DeleteAction = Meta.Model.ForeignKeyAction.Cascade;
        Exec($"alter table {_prefix}_child drop foreign key fk_{_prefix}");

        db.ExecuteSql(db.ForeignKeySql(child.Name, fk)[0]);

        using var conn = new MySqlConnection(Admin);
        conn.Open();
        using var cmd = new MySqlCommand($"select delete_rule from information_schema.referential_constraints where constraint_schema = 'fc_test' and constraint_name = 'fk_{_prefix}'", conn);
        Assert.Equal("CASCADE", cmd.ExecuteScalar());
    }

    [Fact]
    public void Runs_a_statement_inside_the_open_transaction()
    {
        var db = Connect();
        db.TransactionBegin();
        db.ExecuteSql($"insert into {_prefix}_parent values (2, 'two')");
        // The rollback must undo the insert, so a separate connection still counts only the seeded
        // row.
        db.TransactionRollback();

        using var conn = new MySqlConnection(Admin);
        conn.Open();
        using var cmd = new MySqlCommand($"select count(*) from {_prefix}_parent", conn);
        Assert.Equal(1L, Convert.ToInt64(cmd.ExecuteScalar()));
    }

    [Fact]
    public void A_bit_value_is_written_as_a_closed_literal()
    {
        // MySqlConnector reads a bit column as ulong; its literal lacked the closing quote
        var engine = Connect().Engine;
        using var conn = new MySqlConnection(Admin);
        conn.Open();
        // In MariaDB, adding 0 turns a bit value into a number, so the query returns 5 only if
        // SqlValue produced a complete literal for 5UL.
        using var cmd = new MySqlCommand($"select {engine.SqlValue(new SimpleDataType(ColumnType.BIT), false, 5UL)} + 0", conn);
        Assert.Equal(5L, Convert.ToInt64(cmd.ExecuteScalar()));
    }
}
