/*
 * Runs a whole conversion from a PostgreSQL schema into a new SIARD archive file, then opens the
 * archive again through the SIARD adapter to check that both tables arrived with every row. The
 * test belongs to the partial EngineJobTests class and uses its shared members: _id keeps the
 * schema name apart from other runs, _cleanup collects the statement that drops the schema, and
 * _dir is the folder for the archive file.
 */
using Meta;
using Util;
using Xunit;

namespace ReplicationEngine.Tests;

public sealed partial class EngineJobTests
{
    [Fact]
    public async Task Conversion_PostgresToSiard_StartsAndFinishesTheArchive()
    {
        // The target is the empty file that the wizard creates for a new archive.
        var schema = "h35shop" + _id;
        // The drop is registered before the schema exists, so a failure in any later line still
        // leaves it queued.
        _cleanup.Add($"pg:drop schema if exists {schema} cascade");
        PgExec($"""
            create schema {schema};
            create table {schema}.customer (id integer primary key, name varchar(40) not null);
            create table {schema}.item (id integer primary key, code varchar(10));
            insert into {schema}.customer values (1, 'Ann'), (2, 'Cy');
            insert into {schema}.item values (1, 'C1'), (3, 'C3');
            """);
        QualifiedName[] tables = [new(schema, "customer"), new(schema, "item")];
        var info = new ConnInfo(EngineType.Siard) { Database = Path.Combine(_dir, "out.siard") };
        var target = Open(info);
        Assert.True((await target.CreateDatabaseAsync(info)).Ok);

        var project = NewProject(ReplicationProjectType.Conversion, Postgres(), target, tables);
        var coordinator = NewCoordinator(project, ReplicationOperation.Conversion);
        var result = await coordinator.GetStatusAsync();

        Assert.True(result.Ok, result.ErrorMessage);
        Assert.Empty(coordinator.GetStatusLog().TableErrors());
        // A second, new connection on the same path, so the rows are read from the written file
        // rather than from the adapter that wrote them.
        var archive = Open(new ConnInfo(EngineType.Siard) { Database = info.Database });
        archive.Connect();
        archive.FetchTables(false);
        var rows = new List<string>();
        foreach (var (name, columns) in new[] { ("customer", new[] { "id", "name" }), ("item", new[] { "id", "code" }) })
        {
            using var reader = archive.GetTableReader(archive.Tables.Single(t => t.Name.Name == name).Name, columns, columns, null);
            while (reader.Read()) rows.Add($"{reader.GetValue(0)}:{reader.GetValue(1)}");
        }
        // Customer rows come first and item rows second because the loop visits the tables in that
        // order.
        Assert.Equal(["1:Ann", "2:Cy", "1:C1", "3:C3"], rows);
    }
}
