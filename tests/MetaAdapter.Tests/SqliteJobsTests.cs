using Meta;
using Meta.Interfaces;
using Meta.Model;
using MetaAdapter.Base.Readers;
using MetaAdapter.Dbs.Sqlite;
using Microsoft.Data.Sqlite;
using Xunit;

namespace MetaAdapter.Tests;

/// <summary>The jobs of the SQLite adapter, on a database file the test makes.</summary>
public sealed class SqliteJobsTests : IDisposable
{
    /// <summary>
    /// A GUID in the file name keeps the file of each test instance apart from the others.
    /// </summary>
    private readonly string _file = Path.Combine(Path.GetTempPath(), $"meta_{Guid.NewGuid():N}.db");

    public SqliteJobsTests()
    {
        using var conn = new SqliteConnection($"Data Source={_file}");
        conn.Open();
        // The script sets up what the tests check. parent.id is autoincrement and name is not-null
        // varchar(40). child.parent_id carries cascade on delete and set null on update. The index
        // on amount is unique and descending. The two inserts get ids 1 and 2.
        using var cmd = new SqliteCommand("""
            create table parent (id integer primary key autoincrement, name varchar(40) not null default 'x');
            create table child (id integer primary key, parent_id int references parent(id) on delete cascade on update set null, amount numeric(10,2));
            create unique index ix_child_amount on child (amount desc);
            insert into parent (name) values ('one'), ('two');
            """, conn);
        // Microsoft.Data.Sqlite runs every semicolon-separated statement of the command text in
        // this one call.
        cmd.ExecuteNonQuery();
    }

    public void Dispose()
    {
        // Pooled connections can hold the file open, so they are cleared before File.Delete.
        SqliteConnection.ClearAllPools();
        File.Delete(_file);
    }

    /// <summary>
    /// Each call returns a newly connected model with nothing fetched yet, so each test fetches
    /// only what it needs.
    /// </summary>
    private IDatabase Connect()
    {
        var db = Creator.NewDatabase(new ConnInfo(EngineType.SQLite) { Database = _file });
        db.Connect();
        return db;
    }

    [Fact]
    public void Loads_tables_columns_indexes_and_foreign_keys()
    {
        var db = Connect();
        db.FetchTables(false);
        // The names are sorted because the order FetchTables gives them is not part of the check.
        Assert.Equal(["child", "parent"], db.Tables.Select(t => t.Name.Name).OrderBy(n => n));
        // Columns, indexes and constraints are all fetched before FindColumn, Indexes and
        // ForeignKeys are read below.
        db.FetchAllTableColumnsAtOnce();
        db.FetchAllIndexesAtOnce();
        db.FetchAllConstraintsAtOnce();

        var parent = db.FindTable("parent");
        Assert.True(parent.FindColumn("id").Incrementing);
        Assert.True(parent.FindColumn("name").NotNull);
        Assert.Equal((ColumnType.VARCHAR, 40), (parent.FindColumn("name").DataType.ColumnType, parent.FindColumn("name").DataType.Precision));
        var child = db.FindTable("child");
        // The primary key may also be listed among the indexes, so the test picks the single index
        // that is not primary.
        var index = Assert.Single(child.Indexes, i => !i.IsPrimary);
        Assert.Equal(("ix_child_amount", IndexType.Unique), (index.Name, index.Type));
        Assert.Equal(Meta.Model.Index.IndexDirection.Descending, Assert.Single(index.Columns).SortDirection);
        var fk = Assert.Single(child.ForeignKeys);
        // ReferencedColumn maps the local column parent_id to the column id that it points to in
        // parent.
        Assert.Equal(("parent", "id"), (fk.ForeignTableName.Name, fk.ReferencedColumn("parent_id")));
        Assert.Equal((ForeignKeyAction.Cascade, ForeignKeyAction.SetNull), (fk.DeleteAction, fk.UpdateAction));
    }

    [Fact]
    public void Reads_rows_through_TransformingReader()
    {
        var db = Connect();
        db.FetchTables(false);
        var parent = db.FindTable("parent");
        db.FetchSingleTableColumns(parent, false);
        var names = parent.Columns.Select(c => c.Name).ToArray();
        // TransformingReader wraps the table reader built from the column names and db.Expanded of
        // each name, and it is given the table's columns and the database.
        using var reader = new TransformingReader(db.GetTableReader(parent.Name, names, names.Select(db.Expanded)), parent.Columns.ToArray(), db);
        var rows = new List<string>();
        while (reader.Read()) rows.Add($"{reader.GetValue(0)}:{reader.GetValue(1)}");
        // The two inserted rows come back as id:name pairs, 1:one and 2:two.
        Assert.Equal(["1:one", "2:two"], rows);
    }

    [Fact]
    public void Fetching_a_table_s_columns_twice_leaves_each_column_once()
    {
        var db = Connect();
        db.FetchTables(false);
        var parent = db.FindTable("parent");
        db.FetchSingleTableColumns(parent, false);
        // The second fetch must not append the columns again, so the list stays exactly id and
        // name.
        db.FetchSingleTableColumns(parent, false);
        Assert.Equal(["id", "name"], parent.Columns.Select(c => c.Name));
    }

    [Fact]
    public void Parsing_a_script_goes_on_past_a_statement_it_neither_reads_nor_skips()
    {
        // A pragma starts no statement that the parser reads or skips by its keyword; Parse steps over it and returns.
        var parse = Task.Run(() => new SqliteParser(Connect()).Parse("pragma foreign_keys = off;"));
        // The parse runs on a pool thread with a ten-second wait, so a parser that never returns
        // fails the test instead of hanging the run.
        Assert.True(parse.Wait(TimeSpan.FromSeconds(10)));
    }

    [Fact]
    public void Escaped_text_keeps_its_quotes()
    {
        var engine = Connect().Engine;
        using var conn = new SqliteConnection($"Data Source={_file}");
        conn.Open();
        // SqlValue renders it's as a VARCHAR literal. Selecting that literal shows whether SQLite
        // reads it back with its apostrophe intact.
        using var cmd = new SqliteCommand($"select {engine.SqlValue(new SimpleDataType(ColumnType.VARCHAR), false, "it's")}", conn);
        Assert.Equal("it's", cmd.ExecuteScalar());
    }
}
