/*
 * Runs the CSV engine end to end on a temporary folder that holds a two-row people.csv with a
 * header line. The tests connect through Creator.NewDatabase, using a ConnInfo that names the
 * folder as the database and sets the separator, the row delimiter and how the header is handled.
 * They then call FetchTables, then FetchSingleTableColumns, then GetTableReader, because each step
 * uses the table list or columns filled in by the step before. The last test writes rows with the
 * direct writer instead and compares the resulting file text exactly.
 */
using Meta;
using Meta.ConnInfos;
using Meta.Interfaces;
using Meta.Loader;
using MetaAdapter.Base;
using MetaAdapter.Base.Readers;
using MetaAdapter.Dbs.Csv;
using MetaAdapter.Storage.Local;
using Xunit;

namespace MetaAdapter.Tests;

/// <summary>The jobs of the CSV engine, on files in a folder the test makes; Creator hands the engine its local storage.</summary>
public sealed class CsvJobsTests : IDisposable
{
    /// <summary>
    /// xUnit builds a new instance for each test, so every test gets its own fresh temporary folder
    /// and never sees another test's files.
    /// </summary>
    private readonly string _folder = Directory.CreateTempSubdirectory("meta_csv").FullName;

    public CsvJobsTests()
    {
        File.WriteAllText(Path.Combine(_folder, "people.csv"), "id,name\n1,Ann\n2,Bob\n");
    }

    /// <summary>
    /// Deletes the folder recursively, so files a test adds, such as out.csv or extra tables, are
    /// removed as well.
    /// </summary>
    public void Dispose() => Directory.Delete(_folder, true);

    private IDatabase Connect()
    {
        var db = Creator.NewDatabase(new ConnInfo(EngineType.CSV) { Database = _folder, FirstRowColumns = true, CsvSeparator = ',', CsvRowDelimiter = "\n" });
        db.Connect();
        return db;
    }

    [Fact]
    public void Reads_a_file_as_a_table_through_TransformingReader()
    {
        var db = Connect();
        db.FetchTables(false);
        var table = Assert.Single(db.Tables);
        Assert.Equal("people", table.Name.Name);
        db.FetchSingleTableColumns(table, false);
        Assert.Equal(["id", "name"], table.Columns.Select(c => c.Name));

        var names = table.Columns.Select(c => c.Name).ToArray();
        // The table's own column names serve as both name arguments, so every column is read as
        // itself; TransformingReader wraps the raw reader together with the fetched column
        // definitions and the database.
        using var reader = new TransformingReader(db.GetTableReader(table.Name, names, names, null), table.Columns.ToArray(), db);
        var rows = new List<string>();
        while (reader.Read()) rows.Add($"{reader.GetValue(0)}:{reader.GetValue(1)}");
        Assert.Equal(["1:Ann", "2:Bob"], rows);
    }

    [Fact]
    public void Files_of_one_table_name_in_two_schemas_are_both_read_as_tables()
    {
        File.WriteAllText(Path.Combine(_folder, "sales.orders.csv"), "id\n1\n");
        File.WriteAllText(Path.Combine(_folder, "hr.orders.csv"), "id\n2\n");
        var db = Connect();
        db.FetchTables(false);
        // Both files end in orders and differ only in the part before the dot, which the expected
        // names show as the schema, e.g. sales.orders. Sorting keeps the check independent of
        // directory enumeration order.
        Assert.Equal(["hr.orders", "people", "sales.orders"], db.Tables.Select(t => t.Name.ToString()).Order());
    }

    [Fact]
    public void Reads_a_file_in_a_built_in_code_page()
    {
        File.Delete(Path.Combine(_folder, "people.csv"));
        // Latin-1 stores the accented letter as a single byte that is not valid UTF-8 on its own,
        // so the value comes back right only when Charset 28591 (Latin-1) is applied on the next
        // line.
        File.WriteAllBytes(Path.Combine(_folder, "people.csv"), System.Text.Encoding.Latin1.GetBytes("id,name\n1,José\n"));
        var db = Creator.NewDatabase(new ConnInfo(EngineType.CSV) { Database = _folder, FirstRowColumns = true, CsvSeparator = ',', CsvRowDelimiter = "\n", Charset = "28591" });
        db.Connect();
        db.FetchTables(false);
        var table = Assert.Single(db.Tables);
        db.FetchSingleTableColumns(table, false);

        using var reader = db.GetTableReader(table.Name, ["id", "name"], ["id", "name"], null);
        Assert.True(reader.Read());
        Assert.Equal("José", reader.GetValue(1));
    }

    [Fact]
    public void Reads_a_file_without_a_header_as_text()
    {
        File.WriteAllText(Path.Combine(_folder, "people.csv"), "1,Ann\n2,Bob\n");
        // With FirstRowColumns off, every line is data and the columns get generated names,
        // Column1 and Column2; AllColumnsAreText types every column as text instead of inferring
        // types.
        var db = Creator.NewDatabase(new ConnInfo(EngineType.CSV) { Database = _folder, FirstRowColumns = false, CsvSeparator = ',', CsvRowDelimiter = "\n", FileDataInferring = Meta.FileStorage.FileDataInferring.AllColumnsAreText });
        db.Connect();
        db.FetchTables(false);
        var table = Assert.Single(db.Tables);
        db.FetchSingleTableColumns(table, false);
        Assert.Equal(["Column1", "Column2"], table.Columns.Select(c => c.Name));

        using var reader = db.GetTableReader(table.Name, ["Column1", "Column2"], ["Column1", "Column2"], null);
        var rows = new List<string>();
        while (reader.Read()) rows.Add($"{reader.GetValue(0)}:{reader.GetValue(1)}");
        Assert.Equal(["1:Ann", "2:Bob"], rows);
    }

    [Fact]
    public async Task Writes_rows_to_a_file_with_the_direct_writer()
    {
        var db = Connect();
        var columns = new[]
        {
            new LoaderColumnInfo { Name = "id", DataType = new SimpleDataType(ColumnType.I4) },
            new LoaderColumnInfo { Name = "note", DataType = new SimpleDataType(ColumnType.NTEXT) }
        };
        var path = Path.Combine(_folder, "out.csv");
        await using (var stream = File.Create(path))
        {
            // The stream overload of GetDirectTableWriter is reached through the concrete Database
            // type, hence the cast; the writer writes into the caller's stream, which the await
            // using block closes after Finish.
            var writer = ((Database)db).GetDirectTableWriter(db.Info, stream, System.Text.Encoding.UTF8, columns);
            await writer.WriteRow([1, "say \"hi\""], 0);
            await writer.WriteRow([2, null], 0);
            await writer.WriteRow([3, "Smith, John"], 0);
            await writer.WriteRow([4, "two\nlines"], 0);
            await writer.Finish();
        }

        // Expected output: header names quoted, the integer bare, embedded quotes doubled inside a
        // quoted field, a null as nothing after the comma, and a field containing the separator or
        // a line break wrapped in quotes. Every row ends with the delimiter.
        Assert.Equal("\"id\",\"note\"\n1,\"say \"\"hi\"\"\"\n2,\n3,\"Smith, John\"\n4,\"two\nlines\"\n", File.ReadAllText(path));
    }
}
