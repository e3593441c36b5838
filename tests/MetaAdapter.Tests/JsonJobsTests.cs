/*
 * Round-trips the JSON engine on a temporary folder. One test writes two rows with the direct
 * writer and reads them back through a second database object on the same folder. The other reads
 * a hand-written file in which the objects do not all carry the same fields. Both expect a missing
 * or null value to format as empty text.
 */
using Meta;
using Meta.Loader;
using Xunit;

namespace MetaAdapter.Tests;

/// <summary>The JSON engine on a folder the test makes: a table written by its direct writer and read back.</summary>
public sealed class JsonJobsTests : IDisposable
{
    private readonly string _folder = Directory.CreateTempSubdirectory("meta_json").FullName;

    public void Dispose() => Directory.Delete(_folder, true);

    [Fact]
    public async Task Writes_a_table_and_reads_it_back()
    {
        var info = new ConnInfo(EngineType.Json) { Database = _folder };
        var target = Creator.NewDatabase(info);
        target.Connect();
        var columns = new[]
        {
            new LoaderColumnInfo { Name = "id", DataType = new SimpleDataType(ColumnType.I4) },
            new LoaderColumnInfo { Name = "name", DataType = new SimpleDataType(ColumnType.NVARCHAR) }
        };
        // The rows are complete in the file only after the writer is disposed at the end of this
        // block; the read-back starts after that.
        await using (var writer = target.GetDirectTableWriter(info, new QualifiedName("people", false), columns, null, null))
        {
            await writer.WriteRow([1, "Ann"], 0);
            // DBNull.Value is the null written here; it reads back as a value whose text is empty.
            await writer.WriteRow([2, DBNull.Value], 0);
        }

        // A separate database object reads the folder afresh, so nothing held by the writing
        // object takes part in the read.
        var db = Creator.NewDatabase(new ConnInfo(EngineType.Json) { Database = _folder });
        db.Connect();
        db.FetchTables(false);
        var table = Assert.Single(db.Tables);
        Assert.Equal("people", table.Name.Name);
        db.FetchSingleTableColumns(table, false);
        Assert.Equal(["id", "name"], table.Columns.Select(c => c.Name));
        Assert.Equal(2, await db.GetTableRecordCountAsync(table.Name, null));

        using var reader = db.GetTableReader(table.Name, ["id", "name"], ["id", "name"], null);
        var rows = new List<string>();
        while (reader.Read()) rows.Add($"{reader.GetValue(0)}:{reader.GetValue(1)}");
        Assert.Equal(["1:Ann", "2:"], rows);
    }

    [Fact]
    public void A_field_missing_from_a_later_object_reads_as_null()
    {
        // The second object has no name field; the column list still includes name, and that row's
        // value reads as null.
        File.WriteAllText(Path.Combine(_folder, "people.json"), """[{"id":1,"name":"Ann"},{"id":2}]""");
        var db = Creator.NewDatabase(new ConnInfo(EngineType.Json) { Database = _folder });
        db.Connect();
        db.FetchTables(false);
        var table = Assert.Single(db.Tables);
        db.FetchSingleTableColumns(table, false);

        using var reader = db.GetTableReader(table.Name, ["id", "name"], ["id", "name"], null);
        var rows = new List<string>();
        while (reader.Read()) rows.Add($"{reader.GetValue(0)}:{reader.GetValue(1)}");
        Assert.Equal(["1:Ann", "2:"], rows);
    }
}
