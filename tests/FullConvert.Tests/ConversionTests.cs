/*
 * Converts a SQLite source with two related tables into the PostgreSQL test database, then queries
 * PostgreSQL for the rows, a sum, the index and the foreign key. FetchAndConvertAsync runs the
 * metadata fetch, applies a table selection and then runs the conversion, failing on any reported
 * error. PgScalar runs a single query on its own connection; both are internal static, and
 * ComparisonTests also calls PgScalar. The created tables are dropped whether or not the asserts
 * pass.
 */
extern alias engine004;

using engine004::ReplicationEngine;
using Meta;
using MetaAdapter;
using Microsoft.Data.Sqlite;
using Npgsql;
using Xunit;
using Xunit.Abstractions;

/// <summary>
/// A conversion as the program runs it: the overview's metadata fetch (OverviewViewModel), then a
/// TableReplicator for ReplicationOperation.Conversion with the request ProgressViewModel.RunAsync
/// builds. The source is a SQLite file, the target the PostgreSQL test database.
/// </summary>
public class ConversionTests(ITestOutputHelper output)
{
    /// <summary>
    /// Same server, credentials and database as the ConnInfo built for the engine, so the checks
    /// see what the conversion wrote.
    /// </summary>
    private const string PgServer = "Host=127.0.0.1;Port=5432;Username=postgres;Password=postgres;Database=fc_test";

    [Fact]
    public async Task ConversionCreatesTheTablesWithTheirRowsIndexesAndKeys()
    {
        // The 8 hex digits appear in both table names and the index name, keeping runs apart.
        string id = Guid.NewGuid().ToString("N")[..8];
        string customers = $"fc3_cust_{id}", orders = $"fc3_ord_{id}";
        string dir = Directory.CreateTempSubdirectory("fc-conv-").FullName;
        string sourceFile = Path.Combine(dir, "source.db");
        using (var conn = new SqliteConnection($"Data Source={sourceFile}"))
        {
            conn.Open();
            using var cmd = conn.CreateCommand();
            // orders references customers and has an index on customer_id, so the conversion has a
            // foreign key and an index to carry over; the order totals 5.5 + 7 + 1 sum to the 13.5
            // checked below.
            cmd.CommandText = $"CREATE TABLE {customers} (id INTEGER PRIMARY KEY, name TEXT NOT NULL);" +
                              $"CREATE TABLE {orders} (id INTEGER PRIMARY KEY, customer_id INTEGER REFERENCES {customers}(id), total NUMERIC);" +
                              $"CREATE INDEX ix_{orders}_customer ON {orders} (customer_id);" +
                              $"INSERT INTO {customers} VALUES (1, 'a'), (2, 'b'); INSERT INTO {orders} VALUES (10, 1, 5.5), (11, 2, 7), (12, 2, 1);";
            cmd.ExecuteNonQuery();
        }
        SqliteConnection.ClearAllPools();

        var project = new ReplicationProject3();
        project.SetProjectUuid(Guid.NewGuid());
        // the wizard's worker count with parallel workers on
        project.GetProjectSettings().SetRowLimit(2);
        await project.AddDatabaseAsync(string.Empty, Creator.NewDatabase(new ConnInfo { Type = EngineType.SQLite, Database = sourceFile }));
        var target = new ConnInfo(EngineType.Postgres) { Server = "127.0.0.1", Port = 5432, Username = "postgres", Password = "postgres", Database = "fc_test" };
        // as the connection panel leaves it: the engine's own connection settings filled in
        target.FillDbConnInfos();
        project.AssignPrimaryDatabase(target);

        try
        {
            // The predicate selects every fetched table.
            await FetchAndConvertAsync(project, table => true, output);
            // the record count before the copy, and the copied rows as the progress screen reads them
            var copied = project.GetTables().Single(table => table.Name.Name == orders);
            // Both values are 3 for the three order rows; RecordsRun is only filled because this
            // conversion counts records.
            Assert.Equal((3L, 3L), (copied.GetTableOptions().RecordsRun, copied.Status.TableStatusResult().RecordsProcessed));
            Assert.Equal(2L, PgScalar($"select count(*) from public.{customers}"));
            Assert.Equal(13.5m, Convert.ToDecimal(PgScalar($"select sum(total) from public.{orders}")));
            // The index is matched by its column list in indexdef rather than by its name.
            Assert.Equal(1L, PgScalar($"select count(*) from pg_indexes where tablename = '{orders}' and indexdef like '%(customer_id)%'"));
            Assert.Equal(1L, PgScalar($"select count(*) from information_schema.table_constraints where table_name = '{orders}' and constraint_type = 'FOREIGN KEY'"));
        }
        finally
        {
            // Both tables are dropped in one statement, even when an assertion above failed.
            PgScalar($"drop table if exists public.{orders}, public.{customers}");
        }
    }

    /// <summary>
    /// The overview's metadata fetch and table selection, then the conversion as
    /// ProgressViewModel.RunAsync starts it; the run ends ok and without errors.
    /// </summary>
    internal static async Task FetchAndConvertAsync(ReplicationProject3 project, Func<TableReplicationConfig, bool> selected, ITestOutputHelper output)
    {
        var fetch = new ConversionRequest();
        fetch.SetExecutionOptions(new ExecutionOptions { NeverCountRecords = true });
        fetch.SetTableSelection(TableSelection.All);
        fetch.SetParallelScanner(true);
        var fetched = await new TableReplicator(project, ReplicationOperation.MetadataFetch, fetch, CancellationToken.None, null)
            .RunJobAsync().WaitAsync(TimeSpan.FromSeconds(60));
        Assert.True(fetched.Ok, fetched.ErrorMessage);
        foreach (var table in project.GetTables())
        {
            table.SetIsSelected(selected(table));
        }

        var request = new ConversionRequest();
        // The worker count comes from the project's row-limit setting, which the test above sets
        // to 2.
        request.SetMaxWorkers(project.GetProjectSettings().GetRowLimit());
        request.SetExecutionOptions(new ExecutionOptions { NeverCountRecords = false });
        request.SetTableSelection(TableSelection.Selected);
        request.SetIdempotentDataCopy(true);
        var replicator = new TableReplicator(project, ReplicationOperation.Conversion, request, CancellationToken.None, null);
        // A conversion still running after 120 seconds throws TimeoutException rather than hanging
        // the test.
        var result = await replicator.RunJobAsync().WaitAsync(TimeSpan.FromSeconds(120));
        foreach (var e in replicator.GetJob().GetSuccessMessages()) output.WriteLine($"ERR {e.Key}: {string.Join(" | ", e.Value)}");

        Assert.True(result.Ok, result.ErrorMessage);
        // Any entry here fails the test; the loop above has already printed them.
        Assert.Empty(replicator.GetJob().GetSuccessMessages());
    }

    /// <summary>
    /// ExecuteScalar returns the first column of the first row, or null; PostgreSQL's count(*) is
    /// bigint, so the callers compare it with long values such as 2L.
    /// </summary>
    internal static object? PgScalar(string sql)
    {
        using var conn = new NpgsqlConnection(PgServer);
        conn.Open();
        using var cmd = new NpgsqlCommand(sql, conn);
        return cmd.ExecuteScalar();
    }
}
