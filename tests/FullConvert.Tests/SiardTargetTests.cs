/*
 * Converts two tables of a fresh PostgreSQL schema into a SIARD archive, then reads the archive
 * back through a second adapter to check every row. The archive file is first created empty
 * through CreateDatabaseAsync and then assigned as the primary target. The conversion takes only
 * the tables of the test's schema, and the schema and the temp folder are removed in finally.
 */
extern alias engine004;

using engine004::ReplicationEngine;
using Meta;
using MetaAdapter;
using Xunit;
using Xunit.Abstractions;

/// <summary>
/// A conversion from PostgreSQL into a new SIARD archive, whose target is the empty file that the
/// wizard creates (TargetValidation); the archive is read back as a source.
/// </summary>
public class SiardTargetTests(ITestOutputHelper output)
{
    [Fact]
    public async Task ConversionWritesTheArchiveWithTheRowsOfEveryTable()
    {
        // A lowercase name with 8 hex digits stays unquoted in PostgreSQL, so the Parent
        // comparison later matches it as written.
        string schema = "h35shop" + Guid.NewGuid().ToString("N")[..8];
        string dir = Directory.CreateTempSubdirectory("h35-siard-").FullName;
        // The raw string literal sends all five statements in one call.
        ConversionTests.PgScalar($"""
            create schema {schema};
            create table {schema}.customer (id integer primary key, name varchar(40) not null);
            create table {schema}.item (id integer primary key, code varchar(10));
            insert into {schema}.customer values (1, 'Ann'), (2, 'Cy');
            insert into {schema}.item values (1, 'C1'), (3, 'C3');
            """);
        var target = new ConnInfo(EngineType.Siard) { Database = Path.Combine(dir, "out.siard") };
        // The empty archive has to exist before the project names it as its target.
        Assert.True((await Creator.NewDatabase(target).CreateDatabaseAsync(target)).Ok);

        var project = new ReplicationProject3();
        project.SetProjectUuid(Guid.NewGuid());
        project.GetProjectSettings().SetRowLimit(2);
        var source = new ConnInfo(EngineType.Postgres) { Server = "127.0.0.1", Port = 5432, Username = "postgres", Password = "postgres", Database = "fc_test" };
        source.FillDbConnInfos();
        await project.AddDatabaseAsync(string.Empty, Creator.NewDatabase(source));
        project.AssignPrimaryDatabase(target);

        try
        {
            await ConversionTests.FetchAndConvertAsync(project, table => table.Name.Parent == schema, output);
            // A new adapter on the same file makes the read go through what was written to the
            // archive.
            var archive = Creator.NewDatabase(new ConnInfo(EngineType.Siard) { Database = target.Database });
            archive.Connect();
            // Connect and FetchTables come before any GetTableReader call.
            archive.FetchTables(false);
            Assert.Equal("1:Ann 2:Cy", Rows("customer", "name"));
            Assert.Equal("1:C1 3:C3", Rows("item", "code"));

            // Formats each row as id:value and joins them with spaces, for example "1:Ann 2:Cy";
            // the expected strings assume the rows come back in insert order.
            string Rows(string table, string column)
            {
                using var reader = archive.GetTableReader(new QualifiedName(schema, table), ["id", column], ["id", column], null);
                var rows = new List<string>();
                while (reader.Read()) rows.Add($"{reader["id"]}:{reader[column]}");
                return string.Join(" ", rows);
            }
        }
        finally
        {
            // Cascade drops both tables together with the schema.
            ConversionTests.PgScalar($"drop schema {schema} cascade");
            Directory.Delete(dir, true);
        }
    }
}
