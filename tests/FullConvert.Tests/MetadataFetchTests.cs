/*
 * Creates a SQLite source file with one table and attaches it to a new project under the empty
 * alias, with a second SQLite file as primary. It then runs a MetadataFetch TableReplicator over
 * all tables. The project lists no tables before the run and must list orders after it, which
 * shows that the fetch fills the table list and the setup does not.
 */
extern alias engine004;

using engine004::ReplicationEngine;
using Meta;
using Meta.Interfaces;
using MetaAdapter;
using Microsoft.Data.Sqlite;
using Xunit;

/// <summary>
/// The overview screen's metadata fetch (OverviewViewModel.RebuildProject): the source is connected
/// to the project as ReplicationProject.ConnectSourceAsync does, then a TableReplicator runs the
/// MetadataFetch operation, and the project lists the source's tables.
/// </summary>
public class MetadataFetchTests
{
    [Fact]
    public async Task MetadataFetchListsTheSourceTables()
    {
        string dir = Directory.CreateTempSubdirectory("fc-meta-").FullName;
        string sourceFile = Path.Combine(dir, "source.db");
        // The using block closes the connection before the fetch opens the file.
        using (var conn = new SqliteConnection($"Data Source={sourceFile}"))
        {
            conn.Open();
            using var cmd = conn.CreateCommand();
            cmd.CommandText = "CREATE TABLE orders (id INTEGER PRIMARY KEY, name TEXT); INSERT INTO orders VALUES (1, 'a'), (2, 'b');";
            cmd.ExecuteNonQuery();
        }
        // Releases the pooled handle that would otherwise stay open on the source file.
        SqliteConnection.ClearAllPools();

        var project = new ReplicationProject3();
        project.SetProjectUuid(Guid.NewGuid());
        await project.AddDatabaseAsync(string.Empty, Creator.NewDatabase(new ConnInfo { Type = EngineType.SQLite, Database = sourceFile }));
        project.AssignPrimaryDatabase(new ConnInfo { Type = EngineType.SQLite, Database = Path.Combine(dir, "target.db") });

        // This baseline is what makes the later Contains prove that the fetch added the table.
        Assert.Empty(project.GetTables());

        var request = new ConversionRequest();
        request.SetTestTarget(true);
        request.SetExecutionOptions(new ExecutionOptions { NeverCountRecords = true });
        request.SetTableSelection(TableSelection.All);
        request.SetParallelScanner(true);
        // WaitAsync fails the test after 60 seconds instead of letting a stuck fetch block it.
        var result = await new TableReplicator(project, ReplicationOperation.MetadataFetch, request, CancellationToken.None, null)
            .RunJobAsync().WaitAsync(TimeSpan.FromSeconds(60));

        Assert.True(result.Ok, result.ErrorMessage);
        Assert.Contains(project.GetTables(), table => table.Name.Name == "orders");
    }
}
