extern alias engine004;

using engine004::ReplicationEngine;
using Meta;
using MetaAdapter;
using Microsoft.Data.Sqlite;
using MySqlConnector;
using Xunit;
using Xunit.Abstractions;

/// <summary>
/// A conversion into MariaDB as the program runs it (metadata fetch, then ReplicationOperation.Conversion):
/// the SQLite tables land in the MariaDB target's database with their rows, and the foreign key
/// is created there.
/// </summary>
public class MariaDbConversionTests(ITestOutputHelper output)
{
    private const string MariaServer = "Server=127.0.0.1;Port=3306;User ID=fc;Password=fc;Database=fc_test";

    [Fact]
    public async Task ConversionIntoMariaDbCreatesTheTablesWithTheirRowsAndForeignKey()
    {
        string id = Guid.NewGuid().ToString("N")[..8];
        string parents = $"fc3m_par_{id}", children = $"fc3m_chi_{id}";
        string dir = Directory.CreateTempSubdirectory("fc-convm-").FullName;
        string sourceFile = Path.Combine(dir, "source.db");
        using (var conn = new SqliteConnection($"Data Source={sourceFile}"))
        {
            conn.Open();
            using var cmd = conn.CreateCommand();
            cmd.CommandText = $"CREATE TABLE {parents} (id INTEGER PRIMARY KEY, name VARCHAR(20) NOT NULL);" +
                              $"CREATE TABLE {children} (id INTEGER PRIMARY KEY, parent_id INTEGER REFERENCES {parents}(id), note VARCHAR(20));" +
                              $"INSERT INTO {parents} VALUES (1, 'a'), (2, 'b'); INSERT INTO {children} VALUES (10, 1, 'x'), (11, 2, 'y'), (12, 2, NULL);";
            cmd.ExecuteNonQuery();
        }
        SqliteConnection.ClearAllPools();

        var project = new ReplicationProject3();
        project.SetProjectUuid(Guid.NewGuid());
        // the wizard's worker count with parallel workers on
        project.GetProjectSettings().SetRowLimit(2);
        await project.AddDatabaseAsync(string.Empty, Creator.NewDatabase(new ConnInfo { Type = EngineType.SQLite, Database = sourceFile }));
        var target = new ConnInfo(EngineType.MariaDB) { Server = "127.0.0.1", Port = 3306, Username = "fc", Password = "fc", Database = "fc_test" };
        target.FillDbConnInfos();
        project.AssignPrimaryDatabase(target);

        var fetch = new ConversionRequest();
        fetch.SetExecutionOptions(new ExecutionOptions { NeverCountRecords = true });
        fetch.SetTableSelection(TableSelection.All);
        fetch.SetParallelScanner(true);
        var fetched = await new TableReplicator(project, ReplicationOperation.MetadataFetch, fetch, CancellationToken.None, null)
            .RunJobAsync().WaitAsync(TimeSpan.FromSeconds(60));
        Assert.True(fetched.Ok, fetched.ErrorMessage);
        // the overview's "select all"
        foreach (var table in project.GetTables())
        {
            table.SetIsSelected(true);
        }

        try
        {
            var request = new ConversionRequest();
            request.SetMaxWorkers(2);
            request.SetExecutionOptions(new ExecutionOptions { NeverCountRecords = false });
            request.SetTableSelection(TableSelection.Selected);
            request.SetIdempotentDataCopy(true);
            var replicator = new TableReplicator(project, ReplicationOperation.Conversion, request, CancellationToken.None, null);
            var result = await replicator.RunJobAsync().WaitAsync(TimeSpan.FromSeconds(120));
            foreach (var e in replicator.GetJob().GetSuccessMessages()) output.WriteLine($"ERR {e.Key}: {string.Join(" | ", e.Value)}");

            Assert.True(result.Ok, result.ErrorMessage);
            Assert.Empty(replicator.GetJob().GetSuccessMessages());
            Assert.Equal(2L, Convert.ToInt64(MariaScalar($"select count(*) from {parents}")));
            Assert.Equal(3L, Convert.ToInt64(MariaScalar($"select count(*) from {children}")));
            Assert.Equal(1L, Convert.ToInt64(MariaScalar(
                $"select count(*) from information_schema.referential_constraints where constraint_schema = 'fc_test' and table_name = '{children}' and referenced_table_name = '{parents}'")));
        }
        finally
        {
            MariaScalar($"drop table if exists {children}, {parents}");
        }
    }

    private static object? MariaScalar(string sql)
    {
        using var conn = new MySqlConnection(MariaServer);
        conn.Open();
        using var cmd = new MySqlCommand(sql, conn);
        return cmd.ExecuteScalar();
    }
}
