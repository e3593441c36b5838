/*
 * Builds two SQLite files with the same table, the source holding ids 1, 2, 3 and 5 and the target
 * only 1 and 2, then runs a synchronization and reads the target back. The project gets
 * Replication settings. A MetadataFetch run fills its table list, every listed table is selected,
 * and a DataReplication run limited to the selected tables updates the target. The target must end
 * as 1a,2b,3c,5e, with the two missing rows inserted and the existing ones kept.
 */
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
/// with ReplicationOperation.DataReplication) on a replication project whose target only lacks rows:
/// the rows the comparison finds added are inserted through the engine's loader. Deleted and changed
/// rows go through 004's BatchSqlWriter, whose statements are hidden words, so this test has none.
/// </summary>
public class SynchronizationTests(ITestOutputHelper output)
{
    [Fact]
    public async Task SynchronizationInsertsTheRowsTheTargetLacks()
    {
        // The prefix "fc3_sync_" has 9 characters, so the slice to 18 keeps 9 hex digits.
        string items = $"fc3_sync_{Guid.NewGuid():N}"[..18];
        string dir = Directory.CreateTempSubdirectory("fc-sync-").FullName;
        string sourceFile = Sqlite(dir, "source.db", items, "(1, 'a'), (2, 'b'), (3, 'c'), (5, 'e')");
        string targetFile = Sqlite(dir, "target.db", items, "(1, 'a'), (2, 'b')");

        var project = new ReplicationProject3();
        project.SetProjectUuid(Guid.NewGuid());
        project.SetProjectId(Random.Shared.Next(int.MaxValue));
        project.SetProjectSettings(new ReplicationOptionsViewModel(ReplicationProjectType.Replication));
        await project.AddDatabaseAsync(string.Empty, Creator.NewDatabase(new ConnInfo { Type = EngineType.SQLite, Database = sourceFile }));
        project.AssignPrimaryDatabase(new ConnInfo { Type = EngineType.SQLite, Database = targetFile });

        var fetch = new ConversionRequest();
        fetch.SetExecutionOptions(new ExecutionOptions { NeverCountRecords = true });
        fetch.SetTableSelection(TableSelection.All);
        // The table list is empty until this fetch has run, and the selection below depends on it.
        Assert.True((await new TableReplicator(project, ReplicationOperation.MetadataFetch, fetch, CancellationToken.None).RunJobAsync()).Ok);
        // The second run uses TableSelection.Selected, so a table left unselected here would not
        // be synchronized.
        foreach (var table in project.GetTables())
        {
            table.SetIsSelected(true);
        }

        var request = new ConversionRequest();
        request.SetExecutionOptions(new ExecutionOptions { NeverCountRecords = false });
        request.SetTableSelection(TableSelection.Selected);
        var replicator = new TableReplicator(project, ReplicationOperation.DataReplication, request, CancellationToken.None);
        var result = await replicator.RunJobAsync().WaitAsync(TimeSpan.FromSeconds(60));
        // The messages are written before the asserts, so they appear even when one fails.
        foreach (var e in replicator.GetJob().GetSuccessMessages()) output.WriteLine($"ERR {e.Key}: {string.Join(" | ", e.Value)}");

        Assert.True(result.Ok, result.ErrorMessage);
        Assert.Empty(replicator.GetJob().GetSuccessMessages());
        using var conn = new SqliteConnection($"Data Source={targetFile}");
        conn.Open();
        using var cmd = conn.CreateCommand();
        // The inner ORDER BY puts the rows in id order and id || name joins each row, for example
        // 3 and c into "3c", so the target can be compared as a single string.
        cmd.CommandText = $"SELECT group_concat(id || name, ',') FROM (SELECT id, name FROM {items} ORDER BY id)";
        Assert.Equal("1a,2b,3c,5e", cmd.ExecuteScalar());
    }

    /// <summary>
    /// Creates the file with the table, inserts the given VALUES text verbatim, closes the
    /// connection and clears the pools so the file is free, and returns its path.
    /// </summary>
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
