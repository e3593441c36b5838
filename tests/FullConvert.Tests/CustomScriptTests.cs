/*
 * Writes a SQL file, stores its path in the project settings, converts a one-row-pair SQLite table
 * into PostgreSQL, and checks that the file's UPDATE ran on the copied rows. The sequence is the
 * same as in ConversionTests: a metadata fetch, selection of every table, then the conversion,
 * failing on any reported message. Before the copy the UPDATE would match nothing, so "a,done"
 * shows it ran afterwards.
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
/// The project's custom script that runs on the target after a conversion (ScriptRunner: the stage
/// queues a RunScript item, a worker runs it on its target connection).
/// </summary>
public class CustomScriptTests(ITestOutputHelper output)
{
    /// <summary>
    /// Same database as the target ConnInfo below, so PgScalar reads the converted table.
    /// </summary>
    private const string PgServer = "Host=127.0.0.1;Port=5432;Username=postgres;Password=postgres;Database=fc_test";

    [Fact]
    public async Task TheTargetScriptRunsAfterTheConversion()
    {
        string id = Guid.NewGuid().ToString("N")[..8];
        string items = $"fc3_scr_{id}";
        string dir = Directory.CreateTempSubdirectory("fc-script-").FullName;
        string sourceFile = Path.Combine(dir, "source.db");
        using (var conn = new SqliteConnection($"Data Source={sourceFile}"))
        {
            conn.Open();
            using var cmd = conn.CreateCommand();
            cmd.CommandText = $"CREATE TABLE {items} (id INTEGER PRIMARY KEY, name TEXT NOT NULL); INSERT INTO {items} VALUES (1, 'a'), (2, 'b');";
            cmd.ExecuteNonQuery();
        }
        SqliteConnection.ClearAllPools();
        string script = Path.Combine(dir, "after-target.sql");
        // Only id 2 is updated, so the result tells the copied rows apart from the script's
        // change: "a,b" without the script, "a,done" with it.
        File.WriteAllText(script, $"UPDATE public.{items} SET name = 'done' WHERE id = 2;");

        var project = new ReplicationProject3();
        project.SetProjectUuid(Guid.NewGuid());
        // the target's after-conversion script (ScriptRunner reads it through this accessor)
        project.GetProjectSettings().SetPassword(script);
        await project.AddDatabaseAsync(string.Empty, Creator.NewDatabase(new ConnInfo { Type = EngineType.SQLite, Database = sourceFile }));
        var target = new ConnInfo(EngineType.Postgres) { Server = "127.0.0.1", Port = 5432, Username = "postgres", Password = "postgres", Database = "fc_test" };
        target.FillDbConnInfos();
        project.AssignPrimaryDatabase(target);

        var fetch = new ConversionRequest();
        fetch.SetExecutionOptions(new ExecutionOptions { NeverCountRecords = true });
        fetch.SetTableSelection(TableSelection.All);
        // The fetch must succeed before the tables can be selected for the conversion.
        Assert.True((await new TableReplicator(project, ReplicationOperation.MetadataFetch, fetch, CancellationToken.None, null).RunJobAsync()).Ok);
        foreach (var table in project.GetTables())
        {
            table.SetIsSelected(true);
        }

        try
        {
            var request = new ConversionRequest();
            // Records are not counted here; this test checks only the final names.
            request.SetExecutionOptions(new ExecutionOptions { NeverCountRecords = true });
            request.SetTableSelection(TableSelection.Selected);
            var replicator = new TableReplicator(project, ReplicationOperation.Conversion, request, CancellationToken.None, null);
            var result = await replicator.RunJobAsync().WaitAsync(TimeSpan.FromSeconds(120));
            foreach (var e in replicator.GetJob().GetSuccessMessages()) output.WriteLine($"ERR {e.Key}: {string.Join(" | ", e.Value)}");

            Assert.True(result.Ok, result.ErrorMessage);
            Assert.Empty(replicator.GetJob().GetSuccessMessages());
            // string_agg ordered by id joins row 1's 'a' and row 2's 'done'.
            Assert.Equal("a,done", PgScalar($"select string_agg(name, ',' order by id) from public.{items}"));
        }
        finally
        {
            // Drops the converted table even when an assert above failed.
            PgScalar($"drop table if exists public.{items}");
        }
    }

    /// <summary>
    /// Opens a new connection for each query and returns the first column of the first row, or
    /// null.
    /// </summary>
    private static object? PgScalar(string sql)
    {
        using var conn = new NpgsqlConnection(PgServer);
        conn.Open();
        using var cmd = new NpgsqlCommand(sql, conn);
        return cmd.ExecuteScalar();
    }
}
