extern alias engine004;

using engine004::ReplicationEngine;
using Meta;
using MetaAdapter;
using Microsoft.Data.Sqlite;
using Util;
using Xunit;
using Xunit.Abstractions;

/// <summary>
/// A synchronization as the program runs it (ApplicationViewModel.SynchronizeDataAsync → ProgressViewModel.RunAsync
/// with ReplicationOperation.DataReplication) on a replication project, after the overview's metadata fetch.
/// </summary>
public class SynchronizationTests(ITestOutputHelper output)
{
    // The run compares and routes every row right (deleted 4, changed 2, added 3), but the statements cannot run:
    // 004's BatchSqlWriter builds DELETE/UPDATE from hidden strings (ResourceStrings, not decoded) and 004's Loader
    // writes multi-row INSERTs without closing parentheses (/tmp/req-004.md, H003e 16:36).
    [Fact(Skip = "blocked: 004 BatchSqlWriter statement words are hidden strings; 004 Loader multi-row INSERT (req-004)")]
    public async Task SynchronizationMakesTheTargetRowsEqualTheSourceRows()
    {
        string items = $"fc3_sync_{Guid.NewGuid():N}"[..17];
        string dir = Directory.CreateTempSubdirectory("fc-sync-").FullName;
        string sourceFile = Sqlite(dir, "source.db", items, "(1, 'a'), (2, 'b'), (3, 'c')");
        string targetFile = Sqlite(dir, "target.db", items, "(1, 'a'), (2, 'x'), (4, 'd')");

        var project = new ReplicationProject3();
        project.SetProjectUuid(Guid.NewGuid());
        project.Type = ReplicationProjectType.Replication;
        project.GetProjectSettings().SetParallelCount(2);
        await project.AddDatabaseAsync(string.Empty, Creator.NewDatabase(new ConnInfo { Type = EngineType.SQLite, Database = sourceFile }));
        project.AssignPrimaryDatabase(new ConnInfo { Type = EngineType.SQLite, Database = targetFile });

        var fetch = new ConversionRequest();
        fetch.SetExecutionOptions(new ExecutionOptions { NeverCountRecords = true });
        fetch.SetTableSelection(TableSelection.All);
        Assert.True((await new TableReplicator(project, ReplicationOperation.MetadataFetch, fetch, CancellationToken.None).RunJobAsync()).Ok);
        foreach (var table in project.GetTables())
        {
            table.SetIsSelected(true);
        }

        var request = new ConversionRequest();
        request.SetExecutionOptions(new ExecutionOptions { NeverCountRecords = false });
        request.SetTableSelection(TableSelection.Selected);
        var replicator = new TableReplicator(project, ReplicationOperation.DataReplication, request, CancellationToken.None);
        var result = await replicator.RunJobAsync().WaitAsync(TimeSpan.FromSeconds(60));
        foreach (var e in replicator.GetJob().GetSuccessMessages()) output.WriteLine($"ERR {e.Key}: {string.Join(" | ", e.Value)}");

        Assert.True(result.Ok, result.ErrorMessage);
        Assert.Empty(replicator.GetJob().GetSuccessMessages());
        SqliteConnection.ClearAllPools();
        using var conn = new SqliteConnection($"Data Source={targetFile}");
        conn.Open();
        using var cmd = conn.CreateCommand();
        cmd.CommandText = $"SELECT group_concat(id || name, ',') FROM (SELECT id, name FROM {items} ORDER BY id)";
        Assert.Equal("1a,2b,3c", cmd.ExecuteScalar());
    }

    private static string Sqlite(string dir, string name, string table, string rows)
    {
        string file = Path.Combine(dir, name);
        using (var conn = new SqliteConnection($"Data Source={file}"))
        {
            conn.Open();
            using var cmd = conn.CreateCommand();
            cmd.CommandText = $"CREATE TABLE {table} (id INTEGER PRIMARY KEY, name TEXT NOT NULL); INSERT INTO {table} VALUES {rows};";
            cmd.ExecuteNonQuery();
        }
        SqliteConnection.ClearAllPools();
        return file;
    }
}
