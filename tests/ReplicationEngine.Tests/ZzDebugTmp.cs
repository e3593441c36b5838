using Util;
using Xunit;
using Xunit.Abstractions;
using Microsoft.Data.Sqlite;
using Meta;
using MetaAdapter;
namespace ReplicationEngine.Tests;
public class ZzDebugTmp(ITestOutputHelper o)
{
    [Fact]
    public async Task Dump()
    {
        var id = "dbg" + Guid.NewGuid().ToString("N")[..6];
        var dir = Directory.CreateTempSubdirectory("dbg").FullName;
        var file = Path.Combine(dir, "a.db");
        using (var c = new SqliteConnection($"Data Source={file}")) { c.Open(); using var cmd = new SqliteCommand($"create table {id} (id integer primary key, t text); insert into {id} values (1,'a'),(2,'b');", c); cmd.ExecuteNonQuery(); }
        SqliteConnection.ClearAllPools();
        var src = new ConnInfo(EngineType.SQLite) { Database = file }; src.FillDbConnInfos();
        var tgt = new ConnInfo(EngineType.Postgres) { Server = "127.0.0.1", Port = 5432, Username = "postgres", Password = "postgres", Database = "fc_test" }; tgt.FillDbConnInfos();
        var project = new ReplicationProject3();
        project.SetOptions(new ReplicationSettings(ReplicationProjectType.Conversion));
        project.GetOptions().SetParallelism(2);
        project.AddSourceAndTarget(Creator.NewDatabase(src), Creator.NewDatabase(tgt));
        project.AddQualifiedNames([new QualifiedName(id)], true, IdentifierComparisonMode.AlwaysInsensitive);
        var options = new ReplicationOptions2 { Application = AppName.FullConvert, Label = "x", IncludeSchemaModification = true, PageSize = project.GetOptions().GetBatchSize(),
            Filter = new NameOptions { IsRequired = project.GetOptions().GetLogEnabled() }, TableSelection = TableSelection.Selected, UseTimestampForTmpTables = true };
        var co = new ReplicationCoordinator(project, ReplicationOperation.Conversion, options, CancellationToken.None);
        var r = await co.GetStatusAsync();
        o.WriteLine($"ok={r.Ok} {r.ErrorMessage}");
        foreach (var e in co.GetStatusLog().TableErrors()) o.WriteLine($"err {e.Key}: {string.Join("|", e.Value.Select(m => m.ToString()))}");
        foreach (var t in project.GetTables()) o.WriteLine($"copy={t.GetDataCopying()} slice={t.GetSliceCount()} sliced={t.IsSlicedIngest()} where=[{t.SourceWhereResolved}] preserve={t.GetPreserveData()} create={t.GetTableCreation()} parts={t.GetPartitionCount()} run={t.GetRunId()} sel={t.IsSelected()}");
        using var pc = new Npgsql.NpgsqlConnection("Host=127.0.0.1;Username=postgres;Password=postgres;Database=fc_test"); pc.Open();
        using (var q = new Npgsql.NpgsqlCommand($"select count(*) from public.{id}", pc)) o.WriteLine("rows=" + q.ExecuteScalar());
        using (var q = new Npgsql.NpgsqlCommand($"drop table public.{id}", pc)) q.ExecuteNonQuery();
    }
}
