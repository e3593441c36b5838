/*
 * Integration tests that build a replication project between live PostgreSQL, MariaDB and SQLite
 * databases, run it through a coordinator, and then query the target directly to check rows, keys,
 * indexes and types. Each test instance draws an id of its own, and schema and table names are
 * built from it. Every server object a test creates gets a drop statement queued in a cleanup
 * list, which Dispose runs afterwards; a "pg:" prefix sends a statement to PostgreSQL and anything
 * else goes to MariaDB. NewProject, NewCoordinator and RunAsync form the shared path: settings,
 * source and target, selected tables, coordinator options, then the status task whose result the
 * tests assert on. The last two tests check the job tracker and the insert script builder without
 * any server.
 */
using Meta;
using Meta.Interfaces;
using MetaAdapter;
using Microsoft.Data.Sqlite;
using MySqlConnector;
using Npgsql;
using Util;
using Xunit;

namespace ReplicationEngine.Tests;

/// <summary>
/// The engine's jobs, started behind the licence check: a ReplicationProject3 with
/// its settings and a ReplicationOptions2 go to a ReplicationCoordinator, whose status task runs
/// the stages. PostgreSQL and MariaDB are the servers .ci/run starts; every test uses names of its
/// own.
/// </summary>
public sealed partial class EngineJobTests : IDisposable
{
    /// <summary>
    /// Raw connection strings for setting up and inspecting data outside the engine. They point at
    /// the same servers and databases as Postgres() and MariaDb("fc_test"), so the checks see
    /// exactly what the coordinator wrote.
    /// </summary>
    private const string PgServer = "Host=127.0.0.1;Port=5432;Username=postgres;Password=postgres;Database=fc_test";
    private const string MariaServer = "Server=127.0.0.1;Port=3306;User ID=fc;Password=fc;Database=fc_test";

    /// <summary>
    /// xUnit builds a new instance for each test, so each test gets a fresh id: "h4e" plus the
    /// first eight hex digits of a GUID. The "N" format writes lowercase digits, so PostgreSQL
    /// stores unquoted names built from the id unchanged, and catalog queries that compare table
    /// names as strings still match them.
    /// </summary>
    private readonly string _id = "h4e" + Guid.NewGuid().ToString("N")[..8];
    /// <summary>
    /// The statements run in the order they were added. The tests queue a referencing table before
    /// the table it references, so each MariaDB drop happens while no foreign key still points at
    /// it.
    /// </summary>
    private readonly List<string> _cleanup = [];
    /// <summary>
    /// A temporary directory per instance for the SQLite files; Dispose deletes it recursively.
    /// </summary>
    private readonly string _dir = Directory.CreateTempSubdirectory("h4e_").FullName;

    public void Dispose()
    {
        // Releases pooled SQLite connections before the directory delete, because pooled
        // connections would keep the database files open.
        SqliteConnection.ClearAllPools();
        Directory.Delete(_dir, true);
        // Each statement has its own try, so one failing drop (for example, an object the test
        // never got to create) does not stop the rest.
        foreach (var sql in _cleanup)
        {
            try
            {
                // The [3..] slice strips the four-character "pg:" prefix... the prefix is three
                // characters, so the slice leaves just the SQL.
                if (sql.StartsWith("pg:")) PgExec(sql[3..]);
                else MariaExec(sql);
            }
            catch
            {
                // cleanup of a test that failed half-way
            }
        }
    }

    /// <summary>
    /// Opens a fresh connection for every statement, so no connection state is shared between
    /// helpers or tests. The using declarations close the command and connection when the method
    /// returns.
    /// </summary>
    private static void PgExec(string sql)
    {
        using var conn = new NpgsqlConnection(PgServer);
        conn.Open();
        using var cmd = new NpgsqlCommand(sql, conn);
        cmd.ExecuteNonQuery();
    }

    private static void MariaExec(string sql)
    {
        using var conn = new MySqlConnection(MariaServer);
        conn.Open();
        using var cmd = new MySqlCommand(sql, conn);
        cmd.ExecuteNonQuery();
    }

    /// <summary>
    /// ExecuteScalar returns the first column of the first row. The callers convert it with
    /// Convert.ToInt64 or Convert.ToDecimal, or compare it as a string.
    /// </summary>
    private static object PgScalar(string sql)
    {
        using var conn = new NpgsqlConnection(PgServer);
        conn.Open();
        using var cmd = new NpgsqlCommand(sql, conn);
        return cmd.ExecuteScalar();
    }

    /// <summary>
    /// Every call in one instance uses the same file path, id plus ".db". A second call therefore
    /// runs its SQL against the file the first call created. Opening the connection creates the
    /// file if it does not exist yet.
    /// </summary>
    private string SqliteFile(string sql)
    {
        var file = Path.Combine(_dir, _id + ".db");
        using var conn = new SqliteConnection($"Data Source={file}");
        conn.Open();
        using var cmd = new SqliteCommand(sql, conn);
        cmd.ExecuteNonQuery();
        return file;
    }

    private static object MariaScalar(string sql)
    {
        using var conn = new MySqlConnection(MariaServer);
        conn.Open();
        using var cmd = new MySqlCommand(sql, conn);
        return cmd.ExecuteScalar();
    }

    /// <summary>
    /// Every database handle the tests hand to a project passes through here, so FillDbConnInfos
    /// runs on each ConnInfo before Creator.NewDatabase receives it.
    /// </summary>
    private static IDatabase Open(ConnInfo info)
    {
        info.FillDbConnInfos();
        return Creator.NewDatabase(info);
    }

    /// <summary>
    /// The same server, account and database as PgServer, so setup SQL and engine runs work on the
    /// same schemas.
    /// </summary>
    private static IDatabase Postgres() => Open(new ConnInfo(EngineType.Postgres)
        { Server = "127.0.0.1", Port = 5432, Username = "postgres", Password = "postgres", Database = "fc_test" });

    private static IDatabase Sqlite(string file) => Open(new ConnInfo(EngineType.SQLite) { Database = file });

    /// <summary>
    /// The database name is a parameter. The tests pass "fc_test", which is also the database in
    /// MariaServer and the schema their information_schema queries filter on.
    /// </summary>
    private static IDatabase MariaDb(string database) => Open(new ConnInfo(EngineType.MariaDB)
        { Server = "127.0.0.1", Port = 3306, Username = "fc", Password = "fc", Database = database });

    /// <summary>
    /// The settings are attached first because the next line changes them through GetOptions.
    /// Source and target are registered before the table names are added.
    /// </summary>
    private static ReplicationProject3 NewProject(ReplicationProjectType type, IDatabase source, IDatabase target, params QualifiedName[] tables)
    {
        var project = new ReplicationProject3();
        project.SetOptions(new ReplicationSettings(type));
        // One worker per table is plenty; the default of 128 workers opens 128 connections.
        project.GetOptions().SetParallelism(2);
        project.AddSourceAndTarget(source, target);
        project.AddQualifiedNames(tables, true, IdentifierComparisonMode.AlwaysInsensitive);
        return project;
    }

    /// <summary>
    /// Builds a coordinator and awaits its status task. The returned ResultTuple's Ok and
    /// ErrorMessage are what most tests assert first.
    /// </summary>
    private static Task<ResultTuple> RunAsync(ReplicationProject3 project, ReplicationOperation operation, params QualifiedName[] tables) =>
        NewCoordinator(project, operation).GetStatusAsync();

    /// <summary>
    /// The options copy two values from the project's settings: the page size from the batch size,
    /// and the filter's IsRequired from whether logging is enabled. A setting changed on the
    /// project before this call therefore reaches the run.
    /// </summary>
    private static ReplicationCoordinator NewCoordinator(ReplicationProject3 project, ReplicationOperation operation)
    {
        // As Program.StartReplication builds them.
        var options = new ReplicationOptions2
        {
            Application = AppName.FullConvert,
            Label = nameof(EngineJobTests),
            IncludeSchemaModification = true,
            PageSize = project.GetOptions().GetBatchSize(),
            Filter = new NameOptions { IsRequired = project.GetOptions().GetLogEnabled() },
            TableSelection = TableSelection.Selected,
            UseTimestampForTmpTables = true,
        };
        // With CancellationToken.None the run cannot be cancelled from the test; it ends only when
        // the status task completes.
        return new ReplicationCoordinator(project, operation, options, CancellationToken.None);
    }

    [Fact]
    public async Task Conversion_PostgresToMariaDb_CopiesSchemaRowsIndexesAndForeignKeys()
    {
        // The PostgreSQL schema has no counterpart on MariaDB: the tables land in the target's
        // database, so their names carry the test's id.
        var schema = _id;
        string customer = $"{_id}_customer", orders = $"{_id}_orders";
        // One cascade drop of the PostgreSQL schema removes both source tables. The MariaDB copies
        // need drops of their own, orders before customer because of the foreign key.
        _cleanup.Add($"pg:drop schema if exists {schema} cascade");
        _cleanup.Add($"drop table if exists {orders}");
        _cleanup.Add($"drop table if exists {customer}");
        PgExec($"""
            create schema {schema};
            create table {schema}.{customer} (id integer primary key, name varchar(40) not null, joined date);
            create table {schema}.{orders} (id integer primary key, customer_id integer not null references {schema}.{customer} (id), amount numeric(10,2));
            create index ix_{_id}_amount on {schema}.{orders} (amount);
            insert into {schema}.{customer} values (1, 'Ann', '2020-01-02'), (2, 'Bob', null), (3, 'Cy', '2021-03-04');
            insert into {schema}.{orders} values (10, 1, 12.50), (11, 1, 3.25), (12, 3, 100.00);
            """);
        QualifiedName[] tables = [new(schema, customer), new(schema, orders)];

        // The MariaDB target is the fc_test database, which has no schemas below it, so the copied
        // tables carry the bare names.
        var project = NewProject(ReplicationProjectType.Conversion, Postgres(), MariaDb("fc_test"), tables);
        var result = await RunAsync(project, ReplicationOperation.Conversion, tables);

        // ErrorMessage is the assertion's message, so a failed run shows the engine's error text
        // in the test output.
        Assert.True(result.Ok, result.ErrorMessage);
        // The record-count stage reads the source's table sizes from PostgreSQL's statistics. The
        // metadata stage also adds the source database's other tables (unselected), which belong to
        // other tests running beside this one and may be empty, so only the run's tables are checked.
        Assert.All(tables, name => Assert.True(project.FindTable(name)!.GetTableSettings().Bytes > 0));
        // Three customer rows were inserted, one with a null join date, so all three must arrive.
        Assert.Equal(3L, Convert.ToInt64(MariaScalar($"select count(*) from {customer}")));
        // The three order amounts, 12.50 + 3.25 + 100.00, sum to 115.75, so a lost row or a
        // rounded numeric(10,2) value would change the sum.
        Assert.Equal(115.75m, Convert.ToDecimal(MariaScalar($"select sum(amount) from {orders}")));
        // Exactly one constraint from orders to customer shows the foreign key was recreated once
        // on the target.
        Assert.Equal(1L, Convert.ToInt64(MariaScalar(
            $"select count(*) from information_schema.referential_constraints where constraint_schema = 'fc_test' and table_name = '{orders}' and referenced_table_name = '{customer}'")));
        // information_schema.statistics has a row for each indexed column of each index, so any
        // row for amount shows the secondary index was created.
        Assert.True(Convert.ToInt64(MariaScalar(
            $"select count(*) from information_schema.statistics where table_schema = 'fc_test' and table_name = '{orders}' and column_name = 'amount'")) > 0);
    }

    [Fact]
    public async Task Conversion_SqliteToPostgres_CopiesTablesRowsAndIndexes()
    {
        string parent = $"{_id}_parent", child = $"{_id}_child";
        // The child table is dropped before the parent because its foreign key references the
        // parent.
        _cleanup.Add($"pg:drop table if exists public.{child}");
        _cleanup.Add($"pg:drop table if exists public.{parent}");
        var file = SqliteFile($"""
            create table {parent} (id integer primary key, title text not null, price real, data blob);
            create table {child} (id integer primary key, parent_id integer not null references {parent} (id), note text);
            create index ix_{_id}_note on {child} (note);
            insert into {parent} values (1, 'one', 1.5, x'0102'), (2, 'two', null, null);
            insert into {child} values (1, 1, 'a'), (2, 1, 'b'), (3, 2, null);
            """);
        // SQLite has no schemas, so the names have one part; the assertions find the copies in
        // PostgreSQL's public schema.
        QualifiedName[] tables = [new(parent), new(child)];

        var project = NewProject(ReplicationProjectType.Conversion, Sqlite(file), Postgres(), tables);
        var result = await RunAsync(project, ReplicationOperation.Conversion, tables);

        Assert.True(result.Ok, result.ErrorMessage);
        // Both parent rows arrive, including the one whose price and data are null.
        Assert.Equal(2L, Convert.ToInt64(PgScalar($"select count(*) from public.{parent}")));
        // A SQLite BLOB column becomes bytea and keeps its bytes.
        Assert.Equal(1L, Convert.ToInt64(PgScalar($"select count(*) from public.{parent} where data = '\\x0102'::bytea")));
        // All three child rows arrive with parent_id 1 or 2, so the foreign key values were copied
        // unchanged.
        Assert.Equal(3L, Convert.ToInt64(PgScalar($"select count(*) from public.{child} where parent_id in (1, 2)")));
        // pg_indexes.indexdef holds the index's full CREATE INDEX text, so matching "(note)" finds
        // an index on that one column.
        Assert.Equal(1L, Convert.ToInt64(PgScalar($"select count(*) from pg_indexes where tablename = '{child}' and indexdef like '%(note)%'")));
    }

    [Fact]
    public async Task Conversion_PostgresToSqlite_LoadsRowsWithInsertsAndKeepsQuotes()
    {
        // SQLite has no bulk loader: the rows go in as INSERT statements, whose text values are
        // escaped by the engine.
        var schema = _id;
        var notes = $"{_id}_notes";
        _cleanup.Add($"pg:drop schema if exists {schema} cascade");
        PgExec($"""
            create schema {schema};
            create table {schema}.{notes} (id integer primary key, body text);
            insert into {schema}.{notes} values (1, 'it''s'), (2, null);
            """);
        // A query with no effect only creates the empty SQLite file and returns its path, ready to
        // serve as the target.
        var file = SqliteFile("select 1");
        QualifiedName[] tables = [new(schema, notes)];

        var project = NewProject(ReplicationProjectType.Conversion, Postgres(), Sqlite(file), tables);
        var result = await RunAsync(project, ReplicationOperation.Conversion, tables);

        Assert.True(result.Ok, result.ErrorMessage);
        using var conn = new SqliteConnection($"Data Source={file}");
        conn.Open();
        // The subquery fixes the order by id, and coalesce marks nulls with '-'. "it's|-"
        // therefore shows both that the quote survived and that the second row arrived as NULL,
        // not as empty text.
        using var cmd = new SqliteCommand($"select group_concat(coalesce(body, '-'), '|') from (select body from {notes} order by id)", conn);
        Assert.Equal("it's|-", cmd.ExecuteScalar());
    }

    [Fact]
    public async Task Conversion_MariaDbToPostgres_KeepsTheKeysOfAnAutoIncrementTableWithText()
    {
        // A text column sends the rows through INSERT statements, whose header asks PostgreSQL to
        // take the source's keys for the identity column.
        var table = $"{_id}_k";
        _cleanup.Add($"drop table if exists {table}");
        _cleanup.Add($"pg:drop table if exists public.{table}");
        // The explicit keys 3 and 7 are not what a fresh auto-increment sequence would give, so
        // regenerated keys would show up in the check below.
        MariaExec($"create table {table} (id int auto_increment primary key, name varchar(20), note text); insert into {table} values (3, 'a', 'x'), (7, 'b', null)");
        QualifiedName[] tables = [new(table)];

        var project = NewProject(ReplicationProjectType.Conversion, MariaDb("fc_test"), Postgres(), tables);
        var result = await RunAsync(project, ReplicationOperation.Conversion, tables);

        Assert.True(result.Ok, result.ErrorMessage);
        // Each row gives id followed by name, in id order. Kept keys give "3a|7b", while keys
        // numbered afresh from 1 would give "1a|2b".
        Assert.Equal("3a|7b", PgScalar($"select string_agg(id || name, '|' order by id) from {table}"));
    }

    [Fact]
    public async Task Conversion_PostgresSerialToMariaDb_CreatesTheTableWithItsKeyAndAutoIncrement()
    {
        // MariaDB takes the auto-increment column only with a key on it, which the created table
        // gets before the primary key is added.
        var schema = _id;
        var table = $"{_id}_s";
        _cleanup.Add($"pg:drop schema if exists {schema} cascade");
        _cleanup.Add($"drop table if exists {table}");
        // Only n is inserted, so serial fills id with its own values. The two rows carry 5 and 7,
        // giving a sum of 12.
        PgExec($"create schema {schema}; create table {schema}.{table} (id serial primary key, n integer); insert into {schema}.{table} (n) values (5), (7);");
        QualifiedName[] tables = [new(schema, table)];

        var project = NewProject(ReplicationProjectType.Conversion, Postgres(), MariaDb("fc_test"), tables);
        var result = await RunAsync(project, ReplicationOperation.Conversion, tables);

        Assert.True(result.Ok, result.ErrorMessage);
        Assert.Equal(12m, Convert.ToDecimal(MariaScalar($"select sum(n) from {table}")));
        // MariaDB's information_schema.columns reports the auto-increment property in the extra
        // column of the id row.
        Assert.Equal("auto_increment", MariaScalar($"select extra from information_schema.columns where table_schema = 'fc_test' and table_name = '{table}' and column_name = 'id'"));
        // The primary key covers only id, so its index has exactly one statistics row.
        Assert.Equal(1L, Convert.ToInt64(MariaScalar($"select count(*) from information_schema.statistics where table_schema = 'fc_test' and table_name = '{table}' and index_name = 'PRIMARY'")));
    }

    [Fact]
    public async Task Replication_TableMissingOnTheTarget_IsReportedAndTheOthersAreCopied()
    {
        string present = $"{_id}_present", missing = $"{_id}_missing";
        _cleanup.Add($"pg:drop table if exists public.{present}");
        // Only the present table exists on the target; the missing table has no counterpart there.
        PgExec($"create table public.{present} (id integer primary key, name varchar(20))");
        var file = SqliteFile($"""
            create table {present} (id integer primary key, name text);
            create table {missing} (id integer primary key);
            insert into {present} values (1, 'x'), (2, 'y');
            insert into {missing} values (1);
            """);
        QualifiedName[] tables = [new(present), new(missing)];

        var project = NewProject(ReplicationProjectType.Replication, Sqlite(file), Postgres(), tables);
        // The coordinator is kept so that its status log can be read after the run. The run's
        // result is not asserted, since one of its tables is expected to fail.
        var coordinator = NewCoordinator(project, ReplicationOperation.Conversion);
        await coordinator.GetStatusAsync();

        Assert.Equal(2L, Convert.ToInt64(PgScalar($"select count(*) from public.{present}")));
        // The missing table was not created on the target.
        Assert.Equal(0L, Convert.ToInt64(PgScalar($"select count(*) from information_schema.tables where table_name = '{missing}'")));
        // TableErrors is keyed by qualified table name, so the failed table is found by its bare
        // name.
        Assert.Contains(coordinator.GetStatusLog().TableErrors().Keys, name => name.Name == missing);
    }

    [Fact]
    public async Task Validation_RecordCounts_AreFetchedFromSourceAndTarget()
    {
        string table = $"{_id}_items";
        _cleanup.Add($"pg:drop table if exists public.{table}");
        var file = SqliteFile($"create table {table} (id integer primary key, name text); insert into {table} values (1, 'a'), (2, 'b'), (3, 'c');");
        QualifiedName[] tables = [new(table)];
        var project = NewProject(ReplicationProjectType.Conversion, Sqlite(file), Postgres(), tables);
        // The project's setting adds the validation stages and reaches each table as the run starts.
        project.GetOptions().SetDataValidation(Options.DataValidation.RecordCount);

        var result = await RunAsync(project, ReplicationOperation.Conversion, tables);

        Assert.True(result.Ok, result.ErrorMessage);
        var counts = Assert.Single(project.GetExtraInfo().GetRecordsByTable(), entry => entry.Key.Name == table).Value;
        // One count comes from each side of the run, and both equal the three rows inserted.
        Assert.Equal([3L, 3L], counts);
    }

    [Fact]
    public async Task Conversion_SqliteToPostgres_ReportsEachEngineOnItsSide()
    {
        string table = $"{_id}_sides";
        _cleanup.Add($"pg:drop table if exists public.{table}");
        var file = SqliteFile($"create table {table} (id integer primary key); insert into {table} values (1);");
        QualifiedName[] tables = [new(table)];
        var project = NewProject(ReplicationProjectType.Conversion, Sqlite(file), Postgres(), tables);

        await RunAsync(project, ReplicationOperation.Conversion, tables);

        // The extra info records which engine was read and which was written.
        Assert.Equal(EngineType.SQLite, project.GetExtraInfo().GetSourceEngine());
        Assert.Equal(EngineType.Postgres, project.GetExtraInfo().GetTargetEngine());
    }

    [Fact]
    public async Task RecordCount_CountsTheRowsOfEachSourceTable()
    {
        // Tables never analysed have no size in PostgreSQL's statistics, so the counting stage
        // counts their rows; copying None leaves the count as the stage found it.
        var schema = _id;
        _cleanup.Add($"pg:drop schema if exists {schema} cascade");
        PgExec($"""
            create schema {schema};
            create table {schema}.a (id integer primary key);
            create table {schema}.b (id integer primary key, note text);
            insert into {schema}.a select generate_series(1, 3);
            insert into {schema}.b select g, 'n' from generate_series(1, 5) g;
            """);
        QualifiedName[] tables = [new(schema, "a"), new(schema, "b")];
        // The target file does not exist yet. Its "_t" suffix keeps it apart from the file
        // SqliteFile would use.
        var project = NewProject(ReplicationProjectType.Conversion, Postgres(), Sqlite(Path.Combine(_dir, _id + "_t.db")), tables);
        project.GetOptions().SetDataCopying(Options.DataCopying.None);

        // The conversion runs with copying set to None, so the record counts come only from the
        // counting stage.
        var result = await RunAsync(project, ReplicationOperation.Conversion, tables);

        Assert.True(result.Ok, result.ErrorMessage);
        // Only the run's tables: the source database's other tables join the project unselected.
        Assert.Equal([3L, 5L], tables.Select(name => project.FindTable(name)!.GetTableSettings().RecordsRun));
    }

    [Fact]
    public async Task FetchDdl_ReadsTheViewDefinitions()
    {
        // A source without a database alias stands for the worker's own connection, the target:
        // the definitions are read there and kept on the project's target database.
        var schema = _id;
        _cleanup.Add($"pg:drop schema if exists {schema} cascade");
        PgExec($"create schema {schema}; create table {schema}.t (id integer primary key); create view {schema}.v_{_id} as select id from {schema}.t where id > 1;");
        QualifiedName[] tables = [new(schema, "t")];
        // The same PostgreSQL database serves as both source and target.
        var project = NewProject(ReplicationProjectType.Conversion, Postgres(), Postgres(), tables);

        var result = await RunAsync(project, ReplicationOperation.FetchDdl, tables);

        Assert.True(result.Ok, result.ErrorMessage);
        // Views is reached through the IParsingDatabase interface. Single fails if there is no
        // view with that name or more than one.
        var view = Assert.Single(((IParsingDatabase)project.GetTargetDatabase()).Views, v => v.Name.Name == $"v_{_id}");
        // The definition text has to include the view's filter, not just its name.
        Assert.Contains("id > 1", view.Definition);
    }

    [Fact]
    public async Task Conversion_KeepsTheDeleteActionOfAForeignKeyApartFromItsUpdateAction()
    {
        var schema = _id;
        string parent = $"{_id}_p", child = $"{_id}_c";
        _cleanup.Add($"pg:drop schema if exists {schema} cascade");
        _cleanup.Add($"drop table if exists {child}");
        _cleanup.Add($"drop table if exists {parent}");
        // The two actions differ, delete cascading and update not, so both are read back
        // separately.
        PgExec($"""
            create schema {schema};
            create table {schema}.{parent} (id integer primary key);
            create table {schema}.{child} (id integer primary key, parent_id integer references {schema}.{parent} (id) on delete cascade on update no action);
            insert into {schema}.{parent} values (1);
            insert into {schema}.{child} values (1, 1);
            """);
        QualifiedName[] tables = [new(schema, parent), new(schema, child)];
        var project = NewProject(ReplicationProjectType.Conversion, Postgres(), MariaDb("fc_test"), tables);

        var result = await RunAsync(project, ReplicationOperation.Conversion, tables);

        Assert.True(result.Ok, result.ErrorMessage);
        // The delete action arrives as CASCADE.
        Assert.Equal("CASCADE", MariaScalar($"select delete_rule from information_schema.referential_constraints where constraint_schema = 'fc_test' and table_name = '{child}'"));
        // The update action must stay different from the delete action, so a mapping that applied
        // one action to both would fail here.
        Assert.NotEqual("CASCADE", MariaScalar($"select update_rule from information_schema.referential_constraints where constraint_schema = 'fc_test' and table_name = '{child}'"));
    }

    [Fact]
    public async Task MetadataFetch_ReadsTheSourceTablesColumnsKeysAndForeignKeys()
    {
        var schema = _id;
        _cleanup.Add($"pg:drop schema if exists {schema} cascade");
        PgExec($"create schema {schema}; create table {schema}.a (id integer primary key, n text); create table {schema}.b (id integer primary key, a_id integer references {schema}.a (id));");
        QualifiedName[] tables = [new(schema, "a"), new(schema, "b")];
        var project = NewProject(ReplicationProjectType.Conversion, Postgres(), Sqlite(Path.Combine(_dir, _id + "_t.db")), tables);

        // MetadataFetch only reads the source's structure into the project; nothing is written to
        // the SQLite target.
        var result = await RunAsync(project, ReplicationOperation.MetadataFetch, tables);

        Assert.True(result.Ok, result.ErrorMessage);
        var source = project.GetFirstDatabase();
        // The columns come back in their declared order.
        Assert.Equal(["id", "n"], source.FindTable(tables[0])!.Columns.Select(c => c.Name));
        var b = source.FindTable(tables[1])!;
        Assert.Equal(["id", "a_id"], b.Columns.Select(c => c.Name));
        Assert.Single(b.ForeignKeys);
        // b_pkey is the name PostgreSQL gives by default to table b's primary key constraint and
        // its index, so the key arrives as an index.
        Assert.Contains(b.Indexes, index => index.Name == "b_pkey");
    }

    [Fact]
    public async Task Conversion_PostgresToMariaDb_ReadsIntervalAndInetAsTheirTextFormOnce()
    {
        // The source expressions joined a text form to the column itself: the interval's join
        // failed the table, the inet value arrived twice.
        var schema = _id;
        var table = $"{_id}_net";
        _cleanup.Add($"pg:drop schema if exists {schema} cascade");
        _cleanup.Add($"drop table if exists {table}");
        PgExec($"create schema {schema}; create table {schema}.{table} (id integer primary key, span interval, addr inet); insert into {schema}.{table} values (1, '26 hours', '10.0.0.1');");
        QualifiedName[] tables = [new(schema, table)];
        var project = NewProject(ReplicationProjectType.Conversion, Postgres(), MariaDb("fc_test"), tables);

        var result = await RunAsync(project, ReplicationOperation.Conversion, tables);

        Assert.True(result.Ok, result.ErrorMessage);
        // The expected value has both columns joined with '|'. '26 hours' is 26 × 3600 = 93600
        // seconds, and the inet's text form carries its /32 mask, so each column appears exactly
        // once in the value.
        Assert.Equal("93600|10.0.0.1/32", MariaScalar($"select concat(span, '|', addr) from {table}"));
    }

    [Fact]
    public async Task Conversion_PostgresToMariaDb_LoadsTimestampsBefore1970()
    {
        // PostgreSQL timestamps went to MariaDB's TIMESTAMP, which takes 1970 to 2038 only: the
        // table's load failed.
        var schema = _id;
        var table = $"h28d_{_id}_ts";
        _cleanup.Add($"pg:drop schema if exists {schema} cascade");
        _cleanup.Add($"drop table if exists {table}");
        PgExec($"create schema {schema}; create table {schema}.{table} (id integer primary key, ts timestamp, tz timestamptz); insert into {schema}.{table} values (1, '1960-12-31 23:59:59', '1960-12-31 23:59:59+00');");
        QualifiedName[] tables = [new(schema, table)];
        var project = NewProject(ReplicationProjectType.Conversion, Postgres(), MariaDb("fc_test"), tables);

        var result = await RunAsync(project, ReplicationOperation.Conversion, tables);

        Assert.True(result.Ok, result.ErrorMessage);
        // Both the plain timestamp and the UTC-offset value read back as the same 1960 moment,
        // outside the 1970–2038 range that MariaDB's TIMESTAMP takes.
        Assert.Equal("1960-12-31 23:59:59|1960-12-31 23:59:59", MariaScalar($"select concat(cast(ts as datetime), '|', cast(tz as datetime)) from {table}"));
    }

    [Fact]
    public async Task Conversion_SqliteToPostgres_KeepsTheCompositePrimaryKey()
    {
        // SQLite's key columns were read as nullable, so the key became a unique index.
        var table = $"h28d_{_id}_pk";
        _cleanup.Add($"pg:drop table if exists public.{table}");
        // The primary key is declared as a table constraint over two columns, neither of which is
        // declared not null.
        var file = SqliteFile($"create table {table} (id integer, k integer, note text, primary key (id, k)); insert into {table} values (1, 2, 'a');");
        QualifiedName[] tables = [new(table)];
        var project = NewProject(ReplicationProjectType.Conversion, Sqlite(file), Postgres(), tables);

        var result = await RunAsync(project, ReplicationOperation.Conversion, tables);

        Assert.True(result.Ok, result.ErrorMessage);
        // pg_get_constraintdef prints the table's primary key constraint, contype 'p', including
        // both of its columns in order.
        Assert.Equal("PRIMARY KEY (id, k)", PgScalar($"select pg_get_constraintdef(oid) from pg_constraint where conrelid = 'public.{table}'::regclass and contype = 'p'"));
    }

    [Fact]
    public async Task Conversion_PostgresToMariaDb_KeepsTheFractionOfATime()
    {
        var table = $"h31_{_id}_tm";
        // The table name is the same on both sides, so one drop is queued for each server.
        _cleanup.AddRange([$"pg:drop table if exists public.{table}", $"drop table if exists {table}"]);
        PgExec($"create table public.{table} (id integer primary key, tm time(3)); insert into public.{table} values (1, '13:45:10.123');");
        // The table is named directly here, so RunAsync below is called without any table names.
        var project = NewProject(ReplicationProjectType.Conversion, Postgres(), MariaDb("fc_test"), new QualifiedName("public", table));

        // The Mapping stage read the project's target, never connected, as server version 0, and
        // MariaDB's TIME took no precision.
        var result = await RunAsync(project, ReplicationOperation.Conversion);

        Assert.True(result.Ok, result.ErrorMessage);
        // Casting to char shows all three fraction digits, which survive only if the target column
        // kept precision 3.
        Assert.Equal("13:45:10.123", MariaScalar($"select cast(tm as char) from {table}"));
    }

    [Fact]
    public void JobTracker_FirstSliceOfAGroup_AddsTheGroupEntryBesideTheSlices()
    {
        // Starting the first slice adds one group entry with its own copy of the slice's figures.
        static WorkItemState Slice(int id, int slice)
        {
            // Both slices share target partition 7, the group id that FindByGroupId and
            // FindQueuedByParentId use below. In this test, the number passed to SetRetryCount is
            // the one StartJob, FindJob and CompleteJob use for the item.
            var item = new WorkItemState();
            item.SetWorkItemType(ReplicationEngine.WorkItems.WorkItemType.LoadTableData);
            item.SetRetryCount(id);
            item.SetTargetPartition(7);
            // Log carries the figures the assertions read: slice 1 or 2 of 2, 10 records each, and
            // 20 records for the group.
            item.SetLoadTableInfo(new LoadRequest
            {
                SourceTable = new("t"), TargetTable = new("t"), ColumnMappings = null!, KeyColumns = [], IsDryRun = false, LoadBehavior = default,
                Log = new TransferStatistics { Slice = slice, Slices = 2, RecordsTotal = 10, RecordsGroup = 20 },
            });
            return item;
        }
        var tracker = new FullConvertConsole.JobTracker();
        tracker.Enqueue(Slice(5, 1));
        tracker.Enqueue(Slice(6, 2));

        tracker.StartJob(5);
        tracker.StartJob(6);

        var group = tracker.FindByGroupId(7)!;
        // The group entry reports the group's 20 records, while the slice keeps its own 10.
        Assert.Equal(20, group.GetSlice().RecordsTotal);
        // Three jobs are running: two slices plus the group entry added when the first slice
        // started.
        Assert.Equal(3, tracker.GetRunningCount());
        Assert.Equal((1, 10L), (tracker.FindJob(5)!.GetSlice().Slice, tracker.FindJob(5)!.GetSlice().RecordsTotal));
        tracker.CompleteJob(5);
        tracker.CompleteJob(6);
        // Once both slices complete, the group entry no longer counts as running either.
        Assert.Equal(0, tracker.GetRunningCount());
        // The same group object is then found queued under parent id 7.
        Assert.Same(group, tracker.FindQueuedByParentId(7));
    }

    [Fact]
    public void InsertScript_ForATableWithAnIdentity_HoldsTheRequestedNumberOfInserts()
    {
        // SQL Server wraps the rows in identity_insert on and off, which are not rows.
        var db = Creator.NewDatabase(new ConnInfo(EngineType.SQLServer) { Username = "tester" });
        var source = Creator.NewColumn(db.Engine, "id");
        source.DataType = new ColumnDataType(db.Engine.Type, new SimpleDataType(ColumnType.I4));
        var target = Creator.NewColumn(db.Engine, "id");
        // An incrementing target column is what makes the script switch identity_insert on before
        // the rows and off after them.
        target.Incrementing = true;
        var column = new ColumnDefinition("id") { SourceColumn2 = source, TargetColumn2 = target };

        // Three inserts are requested for the one-column key.
        var script = InsertScriptBuilder.BuildInsertStatements(db, new QualifiedName("dbo", "t"), [column], ["id"], 3, new InsertScriptBuilder.JoinOptions());

        // Five statements are expected: three INSERTs plus the identity_insert on and off
        // statements around them.
        Assert.Equal(5, script.Length);
        Assert.Equal(3, script.Count(sql => sql.StartsWith("INSERT")));
    }
}
