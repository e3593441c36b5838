using System.Text;
using Meta;
using Meta.Loader;
using Xunit;

namespace MetaAdapter.Tests;

/// <summary>A DBF connection with the charset its side defaults to writes and reads Cyrillic in that code page.</summary>
public sealed class DbfCharsetTests : IDisposable
{
    private readonly string _folder = Directory.CreateTempSubdirectory("h34c_dbf").FullName;

    public void Dispose() => Directory.Delete(_folder, true);

    [Theory]
    [InlineData(ConnectionSide.Source, 1251)]
    [InlineData(ConnectionSide.Target, 866)]
    public async Task The_default_charset_of_a_side_is_taken(ConnectionSide side, int codePage)
    {
        // as the app does at its start (AppInitializer.Initialize, AppBootstrap)
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance);
        var info = new ConnInfo(EngineType.DBF, side) { Database = _folder };
        var db = Creator.NewDatabase(info);
        db.Connect();
        var columns = new[]
        {
            new LoaderColumnInfo { Name = "id", DataType = new SimpleDataType(ColumnType.DECIMAL) { Precision = 5 } },
            new LoaderColumnInfo { Name = "name", DataType = new SimpleDataType(ColumnType.VARCHAR) { Precision = 20 } }
        };
        await using (var writer = db.GetDirectTableWriter(info, new QualifiedName("h34c_people", false), columns, null, null))
        {
            await writer.WriteRow([7, "Иван"], 0);
            await writer.WriteRow([8, "ann"], 0);
        }

        var bytes = File.ReadAllBytes(Directory.GetFiles(_folder).Single());
        Assert.True(bytes.AsSpan().IndexOf(Encoding.GetEncoding(codePage).GetBytes("Иван")) > 0);
        db.FetchTables(false);
        var table = Assert.Single(db.Tables);
        db.FetchSingleTableColumns(table, false);
        using var reader = db.GetTableReader(table.Name, ["id", "name"], ["id", "name"], null);
        var rows = new List<string>();
        while (reader.Read()) rows.Add($"{reader.GetValue(0)}|{reader.GetValue(1)?.ToString().TrimEnd()}");
        Assert.Equal(["7|Иван", "8|ann"], rows);
    }
}
