/*
 * Creates a throwaway PostgreSQL schema holding a table and a view that filters on price, runs a
 * FetchDdl replication with that database added under the alias "src" and a fresh SQLite file as
 * primary, and checks that the project's one database lists the view with its definition. The
 * schema is dropped with cascade in the finally block, so the table and the view go with it even
 * when an assertion fails.
 */
extern alias engine004;

using engine004::ReplicationEngine;
using Meta;
using Meta.Interfaces;
using MetaAdapter;
using Npgsql;
using Xunit;
using Xunit.Abstractions;

/// <summary>
/// A DDL fetch (ReplicationOperation.FetchDdl): the workers read the views of the PostgreSQL source
/// with their definitions, and the run puts them on the project's source database.
/// </summary>
public class DdlFetchTests(ITestOutputHelper output)
{
    /// <summary>
    /// Names the same server and database as the source ConnInfo below, so the schema that PgScalar
    /// creates is the one the fetch reads.
    /// </summary>
    private const string PgServer = "Host=127.0.0.1;Port=5432;Username=postgres;Password=postgres;Database=fc_test";

    [Fact]
    public async Task DdlFetchReadsTheSourceViewsWithTheirDefinitions()
    {
        // The N format gives 32 hex digits; after the 8-character prefix "fc3_ddl_", the slice to
        // 16 keeps 8 of them, which gives a lowercase unquoted identifier of the form
        // fc3_ddl_1a2b3c4d.
        string schema = $"fc3_ddl_{Guid.NewGuid():N}"[..16];
        // The view's filter is the fragment that the last assertion looks for in the fetched
        // definition.
        PgScalar($"create schema {schema}; create table {schema}.items (id integer primary key, price numeric); " +
                 $"create view {schema}.dear_items as select id from {schema}.items where price > 10;");
        try
        {
            var project = new ReplicationProject3();
            project.SetProjectUuid(Guid.NewGuid());
            var source = new ConnInfo(EngineType.Postgres) { Server = "127.0.0.1", Port = 5432, Username = "postgres", Password = "postgres", Database = "fc_test" };
            source.FillDbConnInfos();
            // a source under its own alias (the empty alias names the target: DdlFetcher)
            await project.AddDatabaseAsync("src", Creator.NewDatabase(source));
            project.AssignPrimaryDatabase(new ConnInfo { Type = EngineType.SQLite, Database = Path.Combine(Directory.CreateTempSubdirectory("fc-ddl-").FullName, "target.db") });

            var request = new ConversionRequest();
            request.SetExecutionOptions(new ExecutionOptions { NeverCountRecords = true });
            request.SetTableSelection(TableSelection.All);
            var replicator = new TableReplicator(project, ReplicationOperation.FetchDdl, request, CancellationToken.None, null);
            // WaitAsync turns a run that hangs into a TimeoutException after 60 seconds instead of
            // a stalled test.
            var result = await replicator.RunJobAsync().WaitAsync(TimeSpan.FromSeconds(60));
            // The messages are written before the asserts, so they show in the test output even
            // when an assert fails.
            foreach (var e in replicator.GetJob().GetSuccessMessages()) output.WriteLine($"ERR {e.Key}: {string.Join(" | ", e.Value)}");

            Assert.True(result.Ok, result.ErrorMessage);
            Assert.Empty(replicator.GetJob().GetSuccessMessages());
            // Single fails unless exactly one database is listed, and IsAssignableFrom fails
            // unless it is an IParsingDatabase, the type that exposes Views.
            var database = Assert.IsAssignableFrom<IParsingDatabase>(project.GetDatabases().Single());
            // Matching on the schema keeps views of other schemas in fc_test out of the check.
            var view = Assert.Single(database.Views, v => v.Name.Parent == schema);
            Assert.Equal("dear_items", view.Name.Name);
            // Only a fragment is checked, so the stored text may differ from the create statement
            // elsewhere.
            Assert.Contains("price > 10", view.Definition);
        }
        finally
        {
            // "if exists" keeps this drop from throwing when the create failed, which would hide
            // the first error.
            PgScalar($"drop schema if exists {schema} cascade");
        }
    }

    /// <summary>
    /// Opens a new connection for each call and disposes it on return; the SQL may hold several
    /// statements, and the first column of the first row comes back, or null when there are no
    /// rows.
    /// </summary>
    private static object? PgScalar(string sql)
    {
        using var conn = new NpgsqlConnection(PgServer);
        conn.Open();
        using var cmd = new NpgsqlCommand(sql, conn);
        return cmd.ExecuteScalar();
    }
}
