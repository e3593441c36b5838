/*
 * Tests the DBF engine on a temporary folder per test. Each test writes a table through the writer
 * from GetDirectTableWriter and lets the await using block dispose that writer. It then fetches
 * tables and columns from the same database object and checks the header, the record count or the
 * rows. The cases cover both target versions with a memo column, stored field widths, a currency
 * column and the code page a connection side uses by default.
 */
using System.Text;
using Meta;
using Meta.Loader;
using Xunit;

namespace MetaAdapter.Tests;

/// <summary>The DBF engine on a folder the test makes: a table written by its direct writer and read back.</summary>
public sealed class DbfJobsTests : IDisposable
{
    private readonly string _folder = Directory.CreateTempSubdirectory("meta_dbf").FullName;

    public void Dispose() => Directory.Delete(_folder, true);

    [Theory]
    [InlineData(DbfTargetVersionType.dBase3)]
    [InlineData(DbfTargetVersionType.VisualFoxPro)]
    public async Task Writes_a_table_and_reads_it_back(DbfTargetVersionType version)
    {
        // DbfTargetVersion selects the file flavour that is written; the theory runs the same
        // round trip once for dBase 3 and once for Visual FoxPro.
        var info = new ConnInfo(EngineType.DBF) { Database = _folder, DbfTargetVersion = version };
        var db = Creator.NewDatabase(info);
        db.Connect();
        var columns = new[]
        {
            new LoaderColumnInfo { Name = "id", DataType = new SimpleDataType(ColumnType.DECIMAL) { Precision = 6 } },
            new LoaderColumnInfo { Name = "name", DataType = new SimpleDataType(ColumnType.VARCHAR) { Precision = 20 } },
            new LoaderColumnInfo { Name = "note", DataType = new SimpleDataType(ColumnType.TEXT) { Precision = version == DbfTargetVersionType.VisualFoxPro ? 4 : 10 } }
        };
        // All reads below come after this block, so they see the table only once the writer has
        // been disposed.
        await using (var writer = db.GetDirectTableWriter(info, new QualifiedName("people", false), columns, null, null))
        {
            await writer.WriteRow([1, "Ann", "first"], 0);
            await writer.WriteRow([2, "Bob", null], 0);
        }

        db.FetchTables(false);
        var table = Assert.Single(db.Tables);
        Assert.Equal("people", table.Name.Name);
        db.FetchSingleTableColumns(table, false);
        Assert.Equal(["id", "name", "note"], table.Columns.Select(c => c.Name));
        // Two rows were written, so the count read from the file is 2; this includes the row whose
        // memo is null.
        Assert.Equal(2, await db.GetTableRecordCountAsync(table.Name, null));

        using var reader = db.GetTableReader(table.Name, ["id", "name", "note"], ["id", "name", "note"], null);
        var rows = new List<string>();
        // a dBase 3 memo fills its 512-byte block with blanks before the end marker
        while (reader.Read()) rows.Add($"{reader.GetValue(0)}:{reader.GetValue(1)}:{reader.GetValue(2)?.ToString().TrimEnd()}");
        // The null memo yields null or text that trims to empty, so that row ends in a bare colon.
        Assert.Equal(["1:Ann:first", "2:Bob:"], rows);
    }

    /// <summary>A field's precision is its stored width: a character field wider than 38 and a numeric field with decimals read back with the width and decimals they were written with.</summary>
    [Fact]
    public async Task Reads_each_field_with_its_written_width()
    {
        // No DbfTargetVersion is set here, so the file is written in the engine's default version.
        var info = new ConnInfo(EngineType.DBF) { Database = _folder };
        var db = Creator.NewDatabase(info);
        db.Connect();
        var columns = new[]
        {
            new LoaderColumnInfo { Name = "name", DataType = new SimpleDataType(ColumnType.VARCHAR) { Precision = 60 } },
            new LoaderColumnInfo { Name = "amount", DataType = new SimpleDataType(ColumnType.DECIMAL) { Precision = 10, Scale = 2 } }
        };
        await using (var writer = db.GetDirectTableWriter(info, new QualifiedName("orders", false), columns, null, null))
        {
            await writer.WriteRow([new string('x', 60), 12.5m], 0);
        }

        db.FetchTables(false);
        var table = Assert.Single(db.Tables);
        db.FetchSingleTableColumns(table, false);
        // The 60-wide character field reads back as 60,0 and the decimal as 10,2, so a width above
        // 38 and a nonzero scale both survive the round trip.
        Assert.Equal(["60,0", "10,2"], table.Columns.Select(c => $"{c.DataType.Precision},{c.DataType.Scale}"));
    }

    [Fact]
    public async Task Writes_a_currency_column_and_reads_it_back()
    {
        // The currency column is written only for the Visual FoxPro target in this test.
        var info = new ConnInfo(EngineType.DBF) { Database = _folder, DbfTargetVersion = DbfTargetVersionType.VisualFoxPro };
        var db = Creator.NewDatabase(info);
        db.Connect();
        var columns = new[]
        {
            new LoaderColumnInfo { Name = "id", DataType = new SimpleDataType(ColumnType.DECIMAL) { Precision = 6 } },
            new LoaderColumnInfo { Name = "price", DataType = new SimpleDataType(ColumnType.MONEY_FRAC4) { Precision = 8 } }
        };
        await using (var writer = db.GetDirectTableWriter(info, new QualifiedName("prices", false), columns, null, null))
        {
            await writer.WriteRow([1, 12.5m], 0);
        }

        db.FetchTables(false);
        var table = Assert.Single(db.Tables);
        db.FetchSingleTableColumns(table, false);
        using var reader = db.GetTableReader(table.Name, ["id", "price"], ["id", "price"], null);
        Assert.True(reader.Read());
        // The value is compared as a double because this test does not fix the CLR type the reader
        // returns for a currency field; 12.5 is exactly representable, so the equality check is
        // exact.
        Assert.Equal(12.5, Convert.ToDouble(reader.GetValue(1)));
    }

    /// <summary>A connection with the charset its side defaults to writes and reads Cyrillic in that code page.</summary>
    [Theory]
    [InlineData(ConnectionSide.Source, 1251)]
    [InlineData(ConnectionSide.Target, 866)]
    public async Task The_default_charset_of_a_side_is_taken(ConnectionSide side, int codePage)
    {
        // as the app does at its start (AppInitializer.Initialize, AppBootstrap)
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance);
        // The second constructor argument names the side, and no Charset is given, so the code
        // page comes from that side's default: the theory pairs Source with 1251 and Target with
        // 866.
        var info = new ConnInfo(EngineType.DBF, side) { Database = _folder };
        var db = Creator.NewDatabase(info);
        db.Connect();
        var columns = new[]
        {
            new LoaderColumnInfo { Name = "id", DataType = new SimpleDataType(ColumnType.DECIMAL) { Precision = 5 } },
            new LoaderColumnInfo { Name = "name", DataType = new SimpleDataType(ColumnType.VARCHAR) { Precision = 20 } }
        };
        await using (var writer = db.GetDirectTableWriter(info, new QualifiedName("people", false), columns, null, null))
        {
            await writer.WriteRow([7, "Иван"], 0);
            await writer.WriteRow([8, "ann"], 0);
        }

        // Single also asserts that the table was written as exactly one file in the folder.
        // Finding the Cyrillic name encoded in the expected code page among the raw bytes shows
        // the file holds that encoding; a result above 0 excludes a miss (-1).
        var bytes = File.ReadAllBytes(Directory.GetFiles(_folder).Single());
        Assert.True(bytes.AsSpan().IndexOf(Encoding.GetEncoding(codePage).GetBytes("Иван")) > 0);
        db.FetchTables(false);
        var table = Assert.Single(db.Tables);
        db.FetchSingleTableColumns(table, false);
        using var reader = db.GetTableReader(table.Name, ["id", "name"], ["id", "name"], null);
        var rows = new List<string>();
        while (reader.Read()) rows.Add($"{reader.GetValue(0)}|{reader.GetValue(1)?.ToString().TrimEnd()}");
        // Reading back through the same connection decodes with the same code page, so both the
        // Cyrillic and the Latin name return intact once trailing padding is trimmed.
        Assert.Equal(["7|Иван", "8|ann"], rows);
    }
}
