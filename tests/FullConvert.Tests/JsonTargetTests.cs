extern alias engine004;

using System.Text.Json;
using engine004::ReplicationEngine;
using Meta;
using MetaAdapter;
using Xunit;
using Xunit.Abstractions;

/// <summary>
/// A conversion from the PostgreSQL test database into a JSON folder, the target holding the
/// defaults its engine selection fills in: the engine cannot create tables, and the file is written.
/// </summary>
public class JsonTargetTests(ITestOutputHelper output)
{
    [Fact]
    public async Task ConversionIntoAJsonFolderWritesTheTableFileWithItsRows()
    {
        string customers = $"h34b_cust_{Guid.NewGuid():N}"[..18];
        string dir = Directory.CreateTempSubdirectory("fc-json-").FullName;
        ConversionTests.PgScalar($"create table public.{customers} (id int primary key, name varchar(40) not null, score numeric(6,2));" +
                                 $"insert into public.{customers} values (1, 'ann, the first', 1.5), (2, 'Иван', null), (3, 'bob', -2)");
        try
        {
            var project = new ReplicationProject3();
            project.SetProjectUuid(Guid.NewGuid());
            var source = new ConnInfo(EngineType.Postgres) { Server = "127.0.0.1", Port = 5432, Username = "postgres", Password = "postgres", Database = "fc_test" };
            source.FillDbConnInfos();
            await project.AddDatabaseAsync(string.Empty, Creator.NewDatabase(source));
            project.AssignPrimaryDatabase(new ConnInfo(EngineType.Json, ConnectionSide.Target) { Database = dir });

            await ConversionTests.FetchAndConvertAsync(project, table => table.Name.Name == customers, output);

            using var json = JsonDocument.Parse(File.ReadAllText(Path.Combine(dir, customers + ".json")));
            Assert.Equal(["1|ann, the first|1.5", "2|Иван|null", "3|bob|-2"],
                json.RootElement.EnumerateArray().Select(row => $"{row.GetProperty("id")}|{row.GetProperty("name")}|{row.GetProperty("score").GetRawText()}"));
        }
        finally
        {
            ConversionTests.PgScalar($"drop table if exists public.{customers}");
            Directory.Delete(dir, true);
        }
    }
}
