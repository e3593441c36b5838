/*
 * Builds small SQLite source and target tables, runs a metadata fetch and then a data comparison
 * through TableReplicator, and checks the source-side counts. The rows are chosen so that each
 * outcome occurs once: id 1 equal, id 2 changed, id 3 added, id 4 deleted. CompareAsync holds the
 * shared project setup and both runs, and Sqlite writes the database files.
 * CompareAndReadTheDiffsAsync also reads the diff files back. The PostgreSQL case uses the
 * database that ConversionTests.PgScalar reaches.
 */
extern alias engine004;

using engine004::ReplicationEngine;
using engine004::ReplicationEngine.Diff;
using Meta;
using MetaAdapter;
using Microsoft.Data.Sqlite;
using Util;
using Xunit;
using Xunit.Abstractions;

/// <summary>
/// A data comparison as the program runs it (ApplicationViewModel.CompareDataAsync → ProgressViewModel.RunAsync
/// with ReplicationOperation.DataComparison) on a replication project, after the overview's metadata
/// fetch; the differences are read back as the review screen reads them (DiffDataReader on the
/// project's diff folder).
/// </summary>
public class ComparisonTests(ITestOutputHelper output)
{
    [Fact]
    public async Task ComparisonCountsAndWritesTheAddedChangedAndDeletedRows()
    {
        // The prefix is 10 characters, and the slice keeps 8 hex digits of a new GUID, so each run
        // gets its own table name.
        string items = $"fc3_items_{Guid.NewGuid():N}"[..18];
        string dir = Directory.CreateTempSubdirectory("fc-cmp-").FullName;
        string sourceFile = Sqlite(dir, "source.db", items, "(1, 'a'), (2, 'b'), (3, 'c')");
        // Against source rows 1 'a', 2 'b', 3 'c': id 1 matches, id 2 differs ('b' vs 'x'), id 3
        // is only in the source and id 4 only in the target, giving one of each count.
        string targetFile = Sqlite(dir, "target.db", items, "(1, 'a'), (2, 'x'), (4, 'd')");
        await CompareAndReadTheDiffsAsync(sourceFile, new ConnInfo { Type = EngineType.SQLite, Database = targetFile });
    }

    [Fact]
    public async Task ComparisonWithAPostgreSqlTargetFindsItsTable()
    {
        // The 10-character prefix plus 10 hex digits fit the 20-character slice.
        string items = $"fc3_pgcmp_{Guid.NewGuid():N}"[..20];
        string sourceFile = Sqlite(Directory.CreateTempSubdirectory("fc-cmp-").FullName, "source.db", items, "(1, 'a'), (2, 'b'), (3, 'c')");
        // The target table is created directly in PostgreSQL with the same rows as the SQLite
        // target, so the same one-of-each counts apply; the finally block drops it even when the
        // comparison fails.
        ConversionTests.PgScalar($"CREATE TABLE public.{items} (id integer PRIMARY KEY, name text NOT NULL); INSERT INTO public.{items} VALUES (1, 'a'), (2, 'x'), (4, 'd')");
        try
        {
            var target = new ConnInfo(EngineType.Postgres) { Server = "127.0.0.1", Port = 5432, Username = "postgres", Password = "postgres", Database = "fc_test" };
            target.FillDbConnInfos();
            await CompareAndReadTheDiffsAsync(sourceFile, target);
        }
        finally
        {
            ConversionTests.PgScalar($"DROP TABLE IF EXISTS public.{items}");
        }
    }

    // A source row whose value the target's column can't take fails alone: the unmatched target rows
    // around it are still compared or deleted, and no row is compared again with one already passed.
    [Theory]
    [InlineData("(1, 5), (2, 6), (3, 'bad'), (4, 8), (5, 9)", "(1, 5), (4, 8), (5, 9)", 3, 1, 0)]
    [InlineData("(1, 5), (2, 'bad')", "(1, 5), (2, 6), (3, 7)", 1, 0, 1)]
    [InlineData("(1, 5), (2, 'bad'), (3, 'bad'), (4, 8)", "(1, 5), (2, 6), (3, 7), (4, 8)", 2, 0, 0, 2)]
    public async Task AFailedRowIsCountedAndTheComparisonGoesOnWithTheRightRows(string sourceRows, string targetRows, long equal, long added, long deleted, long failed = 1)
    {
        // The first row gives 3 equal (ids 1, 4, 5), 1 added (id 2) and 1 failed (id 3). The
        // second gives 1 equal, 1 failed and id 3, which is only in the target, counted as 1
        // deleted. The third gives 2 equal (ids 1, 4) and 2 failed.
        string items = $"fc3_fail_{Guid.NewGuid():N}"[..18];
        string dir = Directory.CreateTempSubdirectory("fc-cmp-").FullName;
        // With INT as the name type, SQLite's type affinity still stores 'bad' as text, so only
        // those rows carry a value a numeric target column rejects.
        string sourceFile = Sqlite(dir, "source.db", items, sourceRows, "INT");
        string targetFile = Sqlite(dir, "target.db", items, targetRows, "INT");
        var stats = (await CompareAsync(sourceFile, new ConnInfo { Type = EngineType.SQLite, Database = targetFile })).Compared.GetSourceStats();
        // ChangedRecords is expected to be 0 in every case, because each row that both sides share
        // has equal numbers.
        Assert.Equal((equal, added, 0L, deleted, failed), (stats.EqualRecords, stats.AddedRecords, stats.ChangedRecords, stats.DeletedRecords, stats.FailedRecords));
    }

    private async Task CompareAndReadTheDiffsAsync(string sourceFile, ConnInfo target)
    {
        var (project, compared) = await CompareAsync(sourceFile, target);
        var stats = compared.GetSourceStats();
        Assert.Equal((1L, 1L, 1L, 1L), (stats.EqualRecords, stats.AddedRecords, stats.ChangedRecords, stats.DeletedRecords));
        // Convert.ToInt64 makes the id check independent of the integer type the reader returns.
        using var added = new engine004::DiffDataReader(project.GetProjectTempFile(), compared.Name, 0, DiffMode.Added);
        Assert.True(added.Read());
        // as DiffRowViewModelProvider reads them: an added row's source values, a deleted row's target values
        Assert.Equal((3L, "c"), (Convert.ToInt64(added.GetBuffer().CurrentValues[0]), added.GetBuffer().CurrentValues[1]));
        // Id 4 exists only in the target, so the deleted reader finds it.
        using var deleted = new engine004::DiffDataReader(project.GetProjectTempFile(), compared.Name, 0, DiffMode.Deleted);
        Assert.True(deleted.Read());
        Assert.Equal((4L, "d"), (Convert.ToInt64(deleted.GetBuffer().OtherValues[0]), deleted.GetBuffer().OtherValues[1]));
    }

    private async Task<(ReplicationProject3 Project, TableReplicationConfig Compared)> CompareAsync(string sourceFile, ConnInfo target)
    {
        var project = new ReplicationProject3();
        project.SetProjectUuid(Guid.NewGuid());
        // as the project wizard does: the id names the project's diff folder
        project.SetProjectId(Random.Shared.Next(int.MaxValue));
        // the options as the project wizard makes them for a replication project (existing target tables)
        project.SetProjectSettings(new ReplicationOptionsViewModel(ReplicationProjectType.Replication));
        // The SQLite file is the compared source; GetSourceStats later reports counts from its
        // side.
        await project.AddDatabaseAsync(string.Empty, Creator.NewDatabase(new ConnInfo { Type = EngineType.SQLite, Database = sourceFile }));
        project.AssignPrimaryDatabase(target);

        var fetch = new ConversionRequest();
        fetch.SetExecutionOptions(new ExecutionOptions { NeverCountRecords = true });
        fetch.SetTableSelection(TableSelection.All);
        // The fetch fills project.GetTables(); without it the selection loop has nothing to mark
        // and Assert.Single at the end fails.
        Assert.True((await new TableReplicator(project, ReplicationOperation.MetadataFetch, fetch, CancellationToken.None).RunJobAsync()).Ok);
        foreach (var table in project.GetTables())
        {
            table.SetIsSelected(true);
        }

        var request = new ConversionRequest();
        // Records are counted for the comparison run, unlike the fetch, which skips counting.
        request.SetExecutionOptions(new ExecutionOptions { NeverCountRecords = false });
        request.SetTableSelection(TableSelection.Selected);
        var replicator = new TableReplicator(project, ReplicationOperation.DataComparison, request, CancellationToken.None);
        // WaitAsync makes a comparison that runs past 60 seconds throw TimeoutException instead of
        // hanging the test.
        var result = await replicator.RunJobAsync().WaitAsync(TimeSpan.FromSeconds(60));
        // The messages go to the test output before the asserts, so a failing run still shows
        // them.
        foreach (var e in replicator.GetJob().GetSuccessMessages()) output.WriteLine($"ERR {e.Key}: {string.Join(" | ", e.Value)}");

        Assert.True(result.Ok, result.ErrorMessage);
        // The source has one table, so exactly one table config is expected and returned with the
        // project.
        return (project, Assert.Single(project.GetTables()));
    }

    /// <summary>
    /// Writes one table with id INTEGER PRIMARY KEY and a name of nameType; rows is spliced in as
    /// the VALUES list.
    /// </summary>
    private static string Sqlite(string dir, string name, string table, string rows, string nameType = "TEXT")
    {
        string file = Path.Combine(dir, name);
        using (var conn = new SqliteConnection($"Data Source={file}"))
        {
            conn.Open();
            using var cmd = conn.CreateCommand();
            cmd.CommandText = $"CREATE TABLE {table} (id INTEGER PRIMARY KEY, name {nameType} NOT NULL); INSERT INTO {table} VALUES {rows};";
            cmd.ExecuteNonQuery();
        }
        // Empties the SQLite connection pools so that no pooled connection keeps the file open
        // when the engine opens it.
        SqliteConnection.ClearAllPools();
        return file;
    }
}
