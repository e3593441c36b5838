/*
 * Builds a one-table SQLite database and exports its schema into a SIARD archive, with the SIARD
 * adapter acting as a conversion target. It then writes two rows with a direct table writer,
 * reopens the archive as a source, and checks the table, columns, record count and rows. The calls
 * run in a fixed order: CreateDatabaseAsync, ConversionStart with the source tables, the row
 * writer, setting Records, and finally ConversionFinish. The archive is read back only after that.
 * A second test round-trips awkward cell text through SanitizeXmlValue, XML serialization and
 * DecodeSiard.
 */
using System.Xml.Linq;
using Meta;
using Meta.Databases.Siard;
using Meta.Interfaces;
using Meta.Loader;
using MetaAdapter.Dbs.Siard;
using Microsoft.Data.Sqlite;
using Xunit;

namespace MetaAdapter.Tests;

/// <summary>The SIARD engine as a target and then as a source, on an archive in a folder the test makes.</summary>
public sealed class SiardJobsTests : IDisposable
{
    /// <summary>
    /// xUnit builds a new class instance for each test, so each test gets its own temporary folder
    /// and no files are shared between the two tests.
    /// </summary>
    private readonly string _folder = Directory.CreateTempSubdirectory("meta_siard").FullName;

    public void Dispose()
    {
        // Pooled SQLite connections can keep source.db open, which would make the recursive delete
        // below fail, so the pools are cleared first.
        SqliteConnection.ClearAllPools();
        Directory.Delete(_folder, true);
    }

    [Fact]
    public async Task Writes_an_archive_and_reads_it_back()
    {
        var sourceFile = Path.Combine(_folder, "source.db");
        // The schema is made over a raw connection that is disposed before the adapter opens the
        // same file.
        using (var conn = new SqliteConnection($"Data Source={sourceFile}"))
        {
            conn.Open();
            using var cmd = new SqliteCommand("create table people (id integer primary key, name varchar(40) not null)", conn);
            cmd.ExecuteNonQuery();
        }
        var source = Creator.NewDatabase(new ConnInfo(EngineType.SQLite) { Database = sourceFile });
        source.Connect();
        // Tables and then their columns are loaded into the source model, because ConversionStart
        // takes these table objects as the schema to create in the archive.
        source.FetchTables(false);
        source.FetchAllTableColumnsAtOnce();

        var info = new ConnInfo(EngineType.Siard) { Database = Path.Combine(_folder, "out.siard") };
        var target = (SiardDatabase)Creator.NewDatabase(info);
        Assert.True((await target.CreateDatabaseAsync(info)).Ok);
        Assert.True((await target.ConversionStart(source.Tables.ToArray())).IsSuccess);

        // The one source table became exactly one SiardTable, and its schema and table folders are
        // what the writer info needs.
        var table = (SiardTable)Assert.Single(target.Tables);
        var columns = table.Columns.Select(c => new LoaderColumnInfo { Name = c.Name, DataType = new SimpleDataType(c.DataType.ColumnType), NotNull = c.NotNull }).ToArray();
        var writerInfo = new DirectTableWriterInfo
        {
            SchemaFolder = table.Schema.Folder,
            TableFolder = table.Folder,
            ColumnsInfo = table.Columns.Cast<SiardColumn>().Select(c => new DirectTableWriterInfo.ColumnInfo { Name = c.Name, Index = c.ColumnIndex }).ToArray()
        };
        // The writer is disposed at the end of this block, before ConversionFinish runs.
        await using (var writer = target.GetDirectTableWriter(info, table.Name, columns, writerInfo, null))
        {
            await writer.WriteRow([1, "Ann"], 0);
            await writer.WriteRow([2, "Bob Lee"], 0);
        }
        // the run's record count gives each table its rows before the finish writes the header
        table.Records = 2;
        // ConversionFinish takes the source databases and a text argument, and it must succeed
        // before the archive is opened again.
        Assert.True((await target.ConversionFinish([source], "test", CancellationToken.None)).IsSuccess);

        // A new SIARD database on the same path reads the finished archive as a source rather than
        // a target.
        var archive = Creator.NewDatabase(new ConnInfo(EngineType.Siard) { Database = info.Database });
        archive.Connect();
        archive.FetchTables(false);
        var read = Assert.Single(archive.Tables);
        Assert.Equal("people", read.Name.Name);
        archive.FetchSingleTableColumns(read, false);
        Assert.Equal(["id", "name"], read.Columns.Select(c => c.Name));
        // The expected 2 matches both the number of rows written and the value set on Records
        // before finishing.
        Assert.Equal(2, await archive.GetTableRecordCountAsync(read.Name, null));

        // The same names are passed as both column lists, and reading yields rows in the order
        // they were written.
        using var reader = archive.GetTableReader(read.Name, ["id", "name"], ["id", "name"], null);
        var rows = new List<string>();
        while (reader.Read()) rows.Add($"{reader.GetValue(0)}:{reader.GetValue(1)}");
        Assert.Equal(["1:Ann", "2:Bob Lee"], rows);
    }

    [Fact]
    public void Cell_text_reads_back_as_written()
    {
        // The text mixes an apostrophe, double quotes, angle brackets, an ampersand, a tab, a
        // backslash and a double space.
        var text = "it's \"a\" <b> & c\td\\e  f";

        // SanitizeXmlValue prepares the text, XElement escapes it in ToString, and Parse unescapes
        // it, so cell.Value holds the sanitized text as an archive would store it.
        var cell = XElement.Parse(new XElement("c1", SiardEngine.SanitizeXmlValue(text, null)).ToString());

        // DecodeSiard must undo whatever SanitizeXmlValue changed and give back the exact input.
        Assert.Equal(text, cell.Value.DecodeSiard());
    }
}
