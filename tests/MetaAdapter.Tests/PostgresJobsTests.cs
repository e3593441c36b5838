/*
 * Runs against a live PostgreSQL server. Each test creates its own schema with parent and child
 * tables, an index, a sequence and two parent rows, and drops the schema with cascade afterwards.
 * Databases are opened through Connect, which fills the connection infos before calling
 * Creator.NewDatabase. The cases cover metadata loading, readers, the bulk loader, SQL literal
 * rendering, trigger and view DDL, and transfers into MariaDB and SQLite targets; one test needs
 * the MariaDB server as well.
 */
using Meta;
using Meta.Interfaces;
using Meta.Loader;
using Meta.Model;
using Meta.Writer;
using MetaAdapter.Base.Readers;
using MetaAdapter.Dbs.Postgres;
using Npgsql;
using Xunit;

namespace MetaAdapter.Tests;

/// <summary>The jobs of the PostgreSQL adapter, against the server on 127.0.0.1:5432 (database fc_test).</summary>
public sealed class PostgresJobsTests : IDisposable
{
    private const string Admin = "Host=127.0.0.1;Port=5432;Username=postgres;Password=postgres;Database=fc_test";
    /// <summary>
    /// A letter plus ten hex GUID characters gives each test instance its own schema name.
    /// </summary>
    private readonly string _schema = "t" + Guid.NewGuid().ToString("N")[..10];

    public PostgresJobsTests()
    {
        Exec($"""
            create schema {_schema};
            create table {_schema}.parent (id int primary key, name varchar(40) not null default 'x', data bytea);
            create table {_schema}.child (id bigint primary key, parent_id int references {_schema}.parent(id), amount numeric(10,2));
            create index ix_child_amount on {_schema}.child (amount);
            create sequence {_schema}.counter start 5;
            insert into {_schema}.parent values (1, 'one'), (2, 'two');
            """);
    }

    /// <summary>
    /// Cascade also removes the objects individual tests add to the schema: extra tables, the
    /// domain, the view, the function and the trigger.
    /// </summary>
    public void Dispose() => Exec($"drop schema {_schema} cascade");

    private static void Exec(string sql)
    {
        using var conn = new NpgsqlConnection(Admin);
        conn.Open();
        using var cmd = new NpgsqlCommand(sql, conn);
        cmd.ExecuteNonQuery();
    }

    private static IDatabase Connect()
    {
        var info = new ConnInfo(EngineType.Postgres) { Server = "127.0.0.1", Port = 5432, Username = "postgres", Password = "postgres", Database = "fc_test" };
        // FillDbConnInfos is called before NewDatabase, here and in the SSL test below.
        info.FillDbConnInfos();
        var db = Creator.NewDatabase(info);
        db.Connect();
        return db;
    }

    [Fact]
    public void NewDatabase_connects()
    {
        var db = Connect();
        Assert.True(db.Connected);
        // The test expects a server whose major version is 15.
        Assert.Equal(15, db.MajorVersion);
        db.Disconnect();
        Assert.False(db.Connected);
    }

    [Fact]
    public void A_generic_profile_gives_the_connection_its_ssl_key()
    {
        // the SSL client key of a generic profile is the key the connection presents, not its SSH key
        var info = new ConnInfo(EngineType.Postgres) { Server = "127.0.0.1", Port = 5432, Username = "postgres", Password = "postgres", Database = "fc_test",
                                                       SslCertificate = "client.crt", SslKey = "client.key", SshKeyFile = "tunnel.key" };
        info.FillDbConnInfos();
        var db = Creator.NewDatabase(info);
        // Connect is never called; the native connection's string is inspected as built and must
        // carry the SslKey from the profile, not SshKeyFile.
        Assert.Equal("client.key", new NpgsqlConnectionStringBuilder(db.NativeConnection.ConnectionString).SslKey);
    }

    [Fact]
    public async Task Loads_schemas_tables_columns_indexes_constraints_and_sequences()
    {
        var db = Connect();
        db.FetchSchemas();
        db.FetchTables(false);
        db.FetchAllTableColumnsAtOnce();
        db.FetchAllIndexesAtOnce();
        db.FetchAllConstraintsAtOnce();
        // The model is filled in this order: schemas, tables, columns, indexes, constraints, then
        // sequences, which is the only asynchronous step.
        await db.FetchSequences();

        var child = db.FindTable(new QualifiedName(_schema, "child"));
        Assert.NotNull(child);
        Assert.Equal(["id", "parent_id", "amount"], child.Columns.Select(c => c.Name));
        var amount = child.FindColumn("amount");
        Assert.Equal(ColumnType.DECIMAL, amount.DataType.ColumnType);
        // numeric(10,2) must come back as DECIMAL with precision 10 and scale 2.
        Assert.Equal((10, 2), (amount.DataType.Precision, amount.DataType.Scale));
        Assert.Contains(child.Indexes, i => i.Name == "ix_child_amount");
        // The child table's primary key appears among its indexes.
        Assert.Contains(child.Indexes, i => i.IsPrimary);
        var fk = Assert.Single(child.ForeignKeys);
        Assert.Equal("parent", fk.ForeignTableName.Name);
        Assert.Contains(db.Sequences, s => s.Name.Name == "counter");
        // a text column has no numeric scale: its default is still read
        Assert.True(db.FindTable(new QualifiedName(_schema, "parent")).FindColumn("name").Default is { Empty: false });
    }

    [Fact]
    public void A_domain_is_loaded_with_its_base_type()
    {
        // format_type(0, null) gives '-', not null: a domain's base type is read through typbasetype
        Exec($"create domain {_schema}.code as varchar(20)");
        var db = Connect();
        db.FetchUserDataTypes();
        var code = db.UserDataTypeFind(new QualifiedName(_schema, "code"));
        // The domain resolves to VARCHAR with precision 20, the length given in its definition.
        Assert.Equal((ColumnType.VARCHAR, 20), (code.SystemType, code.Precision));
    }

    [Fact]
    public void Reads_rows_through_TransformingReader()
    {
        var db = Connect();
        db.FetchTables(false);
        var parent = db.FindTable(new QualifiedName(_schema, "parent"));
        db.FetchSingleTableColumns(parent, false);
        var names = parent.Columns.Select(c => c.Name).ToArray();
        // Each column name is passed through db.Expanded for the expression list, and the fourth
        // argument restricts the read with id > 0.
        using var reader = new TransformingReader(db.GetTableReader(parent.Name, names, names.Select(db.Expanded), "id > 0"), parent.Columns.ToArray(), db);
        var rows = new List<(int, string)>();
        while (reader.Read()) rows.Add((Convert.ToInt32(reader.GetValue(0)), (string)reader.GetValue(1)));
        // The query has no ordering, so the rows are sorted by id before the comparison.
        Assert.Equal([(1, "one"), (2, "two")], rows.OrderBy(r => r.Item1));
    }

    [Fact]
    public async Task Writes_rows_with_the_bulk_loader()
    {
        var db = Connect();
        db.FetchTables(false);
        var parent = db.FindTable(new QualifiedName(_schema, "parent"));
        db.FetchSingleTableColumns(parent, false);
        var columns = parent.Columns.Select(c => new LoaderColumnInfo(c)).ToArray();
        var source = new System.Data.DataTable();
        source.Columns.Add("id", typeof(int));
        source.Columns.Add("name", typeof(string));
        source.Columns.Add("data", typeof(byte[]));
        source.Rows.Add(3, "three", new byte[] { 1, 2 });
        // This row gets only two values, so its data cell stays DBNull and the loader writes a
        // null there.
        source.Rows.Add(4, "four");

        using var loader = db.NewBulkLoader(new BulkLoaderSettings { TableName = parent.Name, SourceColumns = columns, TargetColumns = columns });
        await loader.WriteToServer(source.CreateDataReader(), CancellationToken.None);
        loader.Close();

        // The two seeded rows plus the two loaded rows give 4.
        Assert.Equal(4L, await db.GetTableRecordCountAsync(parent.Name));
        // The bytea value comes back as the same two bytes.
        Assert.Equal(new byte[] { 1, 2 }, db.ExecuteScalar($"select data from {_schema}.parent where id = 3"));
    }

    [Fact]
    public async Task A_text_column_arrives_whole_on_MariaDB()
    {
        // text and a varchar without a length were read as varchar(0): MariaDB received empty strings
        var text = new string('n', 300);
        Exec($"create table {_schema}.notes (note text, memo varchar); insert into {_schema}.notes values ('{text}', '{text}')");
        var db = Connect();
        db.FetchTables(false);
        var notes = db.FindTable(new QualifiedName(_schema, "notes"));
        db.FetchSingleTableColumns(notes, false);
        var target = Creator.NewDatabase(new ConnInfo(EngineType.MariaDB) { Server = "127.0.0.1", Port = 3306, Username = "fc", Password = "fc", Database = "fc_test" });
        target.Connect();
        // The target engine maps each column type into MariaDB terms, and the MariaDB table, named
        // after the schema, is created from those mapped types.
        var types = notes.Columns.Select(c => target.Engine.SanitizedDataType(c.DataType)).ToArray();
        var columns = notes.Columns.Select((c, i) => new LoaderColumnInfo { Name = c.Name, DataType = new SimpleDataType(types[i]) }).ToArray();
        target.ExecuteSql($"create table {_schema} ({string.Join(", ", columns.Select((c, i) => $"{c.Name} {types[i]}"))})");
        try
        {
            var names = columns.Select(c => c.Name).ToArray();
            using var loader = target.NewBulkLoader(new BulkLoaderSettings { TableName = new QualifiedName(_schema), SourceColumns = columns, TargetColumns = columns });
            await loader.WriteToServer(db.GetTableReader(notes.Name, names, names.Select(db.Expanded), null), CancellationToken.None);
            // Each value is 300 characters long, so the concatenation must be 600 n characters
            // with nothing truncated.
            Assert.Equal(text + text, target.ExecuteScalar($"select concat(note, memo) from {_schema}"));
        }
        finally
        {
            // The MariaDB table is dropped even when the load or the check fails.
            target.ExecuteSql($"drop table {_schema}");
        }
    }

    [Fact]
    public void Escaped_text_survives_a_server_whose_backslashes_escape()
    {
        // PostgresDatabase picks Backslash when standard_conforming_strings is off
        var engine = new Meta.Databases.Postgres.PostgresEngine { EscapeMode = Util.QuoteEscape.Backslash };
        using var conn = new NpgsqlConnection(Admin);
        conn.Open();
        // The setting and the select run in one command on one session, so the literal is parsed
        // with backslash escaping on; the apostrophe and the backslash must both come back
        // unchanged.
        using var cmd = new NpgsqlCommand($"set standard_conforming_strings = off; select {engine.SqlValue(new SimpleDataType(ColumnType.VARCHAR), false, @"it's a \ b")}", conn);
        Assert.Equal(@"it's a \ b", cmd.ExecuteScalar());
    }

    /// <summary>A trigger read again from the same database, its user unset, compares equal to the one read before.</summary>
    [Fact]
    public async Task A_trigger_read_twice_compares_equal()
    {
        Exec($"""
            create function {_schema}.touch() returns trigger language plpgsql as $$ begin return new; end $$;
            create trigger trg_touch before insert on {_schema}.parent for each row execute function {_schema}.touch();
            """);
        var first = Connect();
        var second = Connect();
        // Two separate connections each fetch the trigger DDL; the trigger belonging to this
        // test's schema is then taken from each by its parent name.
        await ((IParsingDatabase)first).FetchTriggersDdl();
        await ((IParsingDatabase)second).FetchTriggersDdl();
        var trigger = first.Triggers.Single(t => t.Name.Parent == _schema);
        Assert.True(trigger.EqualTo(second.Triggers.Single(t => t.Name.Parent == _schema)));
    }

    /// <summary>The alter statement of a view taken from Views drops that view and then gives its definition.</summary>
    [Fact]
    public async Task The_alter_statement_of_a_view_drops_it_first()
    {
        Exec($"create view {_schema}.v_parent as select id from {_schema}.parent");
        var db = (IParsingDatabase)Connect();
        await db.FetchViewsDdl();
        var view = db.Views.Single(v => v.Name.Parent == _schema);
        // Splits on the first line break into at most two parts: the drop statement, then the
        // rest, which must be the view's definition followed by a line break.
        var ddl = db.GetAlterViewDdl(view).Split(Environment.NewLine, 2);
        Assert.Equal(view.Definition + Environment.NewLine, ddl[1]);
        db.ExecuteSql(ddl[0]);
        // Running only the first part must remove the view from pg_views.
        Assert.Equal(0L, db.ExecuteScalar($"select count(*) from pg_views where schemaname = '{_schema}'"));
    }

    /// <summary>A key tracker renders the key value it holds, so a keyset filter on it selects the rows past that key.</summary>
    [Fact]
    public void A_key_tracker_renders_the_key_value_it_holds()
    {
        var db = Connect();
        var tracker = new PkValueTracker(new QualifiedName("id"), ColumnType.I4, (Database)db) { Value = 1 };
        // Only id 2 of the seeded ids 1 and 2 passes id > 1, so the count is 1 when ParamValue
        // renders the held value 1.
        Assert.Equal(1L, db.ExecuteScalar($"select count(*) from {_schema}.parent where id > {tracker.ParamValue}"));
    }

    [Fact]
    public void A_bit_value_is_written_as_a_boolean_cast()
    {
        var engine = new Meta.Databases.Postgres.PostgresEngine();
        using var conn = new NpgsqlConnection(Admin);
        conn.Open();
        using var cmd = new NpgsqlCommand($"select {engine.SqlValue(new SimpleDataType(ColumnType.BIT), false, true)}", conn);
        // The rendered literal must evaluate on the server to boolean true.
        Assert.Equal(true, cmd.ExecuteScalar());
    }

    [Fact]
    public async Task Columns_and_sizes_are_read_although_another_table_is_dropped_meanwhile()
    {
        // Another session drops a table after this transaction's snapshot still lists it: a name
        // cast to regclass failed the whole column (and size) query, so no table got columns.
        Exec($"create table {_schema}.gone (id int)");
        var db = Connect();
        // RepeatableRead keeps the snapshot taken at the first query, so FetchTables still lists
        // gone after another session drops it.
        db.TransactionBegin(System.Data.IsolationLevel.RepeatableRead);
        db.FetchTables(false);
        // Exec uses its own connection, so this drop happens outside the open transaction.
        Exec($"drop table {_schema}.gone");

        db.FetchAllTableColumnsAtOnce();
        var (_, sizes) = await db.GetApproximateTableSizesAsync();
        db.TransactionRollback();

        // The child's columns must arrive even though the table list still holds the dropped
        // table.
        Assert.Equal(["id", "parent_id", "amount"], db.FindTable(new QualifiedName(_schema, "child")).Columns.Select(c => c.Name));
        // The size list must include parent with a byte count above zero.
        Assert.Contains(sizes, size => size.Name.Equals(new QualifiedName(_schema, "parent")) && size.Bytes > 0);
    }

    [Fact]
    public void Time_and_timestamptz_read_into_SQLite_text_keep_their_seconds_and_zone()
    {
        // Npgsql hands a TimeOnly and a UTC DateTime, which were formatted as 13:45 and a date without its zone
        Exec($"create table {_schema}.times (t time, ts timestamptz); insert into {_schema}.times values ('13:45:10', '2024-01-02 03:04:05+00')");
        var db = Connect();
        db.FetchTables(false);
        var times = db.FindTable(new QualifiedName(_schema, "times"));
        db.FetchSingleTableColumns(times, false);
        // The SQLite database file is placed in the system temp folder under the schema name.
        var target = Creator.NewDatabase(new ConnInfo(EngineType.SQLite) { Database = Path.Combine(Path.GetTempPath(), _schema + ".db") });
        var mapping = new LoaderColumnMappingSet { Mappings = times.Columns.Select(c => new LoaderColumnMapping(new LoaderColumnInfo(c),
            new LoaderColumnInfo { Name = c.Name, DataType = new SimpleDataType(target.Engine.SanitizedDataType(c.DataType)) })).ToArray() };
        var names = mapping.GetSourceColumnNames();

        // Passing both databases lets TransformingReader convert each value for the SQLite target.
        using var reader = new TransformingReader(db.GetTableReader(times.Name, names, names.Select(db.Expanded)), mapping, db, target);

        Assert.True(reader.Read());
        // Expected text: the time with seven fractional digits, and the timestamp in ISO 8601 UTC
        // form ending in Z.
        Assert.Equal(["13:45:10.0000000", "2024-01-02T03:04:05.0000000Z"], [reader.GetValue(0), reader.GetValue(1)]);
    }
}
