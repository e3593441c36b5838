/*
 * Converts a three-row PostgreSQL table into a CSV or JSON target folder and reads the written
 * file back. ConvertCustomersAsync creates a uniquely named table in public, fills the target
 * ConnInfo through ConnInfoViewModel.Populate for the target side, points its Database at a new
 * temp folder, and converts only that table; it then hands the folder and the table name to the
 * test's check. The rows hold a comma inside a value, Cyrillic text and a null. Cleanup drops the
 * table and deletes the folder in finally.
 */
extern alias engine004;

using System.Text.Json;
using engine004::ReplicationEngine;
using Meta;
using MetaAdapter;
using MetaAdapter.Dbs.Csv;
using MetaAdapter.Dbs.Csv.NativeCsv;
using Meta.ConnInfos;
using Meta.FileStorage;
using MetaAdapter.Storage.Local;
using FullConvert.ViewModels;
using Xunit;
using Xunit.Abstractions;

/// <summary>
/// A PostgreSQL table converted into a file folder (CSV, JSON) whose connection holds the target side's defaults,
/// as the engine selection fills the connection panel.
/// </summary>
public class FileTargetTests(ITestOutputHelper output)
{
    [Fact]
    public async Task ACsvTargetWritesOneLineARowThatReadsBack()
    {
        await ConvertCustomersAsync(EngineType.CSV, (dir, table) =>
        {
            string file = Assert.Single(Directory.GetFiles(dir));
            // One header line plus one line for each row: 1 + 3 = 4.
            Assert.Equal(4, File.ReadAllLines(file).Length);
            // ColumnNamesInFirstRow makes the reader skip the header, so Read yields only the
            // three data rows.
            using var reader = new CsvReader(new LocalStorage(new StorageConnInfo { StagingFolder = dir, StorageType = StorageType.LocalStorage }, EngineType.CSV),
                                             Path.GetFileName(file), new CsvOptions { ColumnNamesInFirstRow = true });
            var names = new List<string>();
            while (reader.Read()) names.Add(Convert.ToString(reader.GetValue(1))!);
            // "ann, the first" coming back whole shows that the comma inside the value survived
            // the write and the read.
            Assert.Equal(["ann, the first", "Иван", "bob"], names);
        });
    }

    [Fact]
    public async Task ConversionIntoAJsonFolderWritesTheTableFileWithItsRows()
    {
        await ConvertCustomersAsync(EngineType.Json, (dir, table) =>
        {
            // The file is named after the table with a .json extension.
            using var json = JsonDocument.Parse(File.ReadAllText(Path.Combine(dir, table + ".json")));
            // GetRawText returns the JSON token as written, so the null score reads as null. Each
            // row is flattened to id|name|score for a single comparison.
            Assert.Equal(["1|ann, the first|1.5", "2|Иван|null", "3|bob|-2"],
                json.RootElement.EnumerateArray().Select(row => $"{row.GetProperty("id")}|{row.GetProperty("name")}|{row.GetProperty("score").GetRawText()}"));
        });
    }

    async Task ConvertCustomersAsync(EngineType engine, Action<string, string> check)
    {
        // The prefix "fc_cust_" has 8 characters, so the slice to 16 keeps 8 hex digits of the
        // Guid.
        string table = $"fc_cust_{Guid.NewGuid():N}"[..16];
        string dir = Directory.CreateTempSubdirectory("fc-files-").FullName;
        ConversionTests.PgScalar($"create table public.{table} (id int primary key, name varchar(40) not null, score numeric(6,2));" +
                                 $"insert into public.{table} values (1, 'ann, the first', 1.5), (2, 'Иван', null), (3, 'bob', -2)");
        try
        {
            var project = new ReplicationProject3();
            project.SetProjectUuid(Guid.NewGuid());
            var source = new ConnInfo(EngineType.Postgres) { Server = "127.0.0.1", Port = 5432, Username = "postgres", Password = "postgres", Database = "fc_test" };
            source.FillDbConnInfos();
            await project.AddDatabaseAsync(string.Empty, Creator.NewDatabase(source));
            var panel = new ConnInfoViewModel();
            // Populate with ConnectionSide.Target fills the target-side defaults, as choosing the
            // engine does in the panel.
            panel.Populate(new ConnInfo(engine, ConnectionSide.Target));
            // "with" makes a copy of the panel's ConnInfo in which only Database is changed, here
            // set to the folder.
            project.AssignPrimaryDatabase(panel.Info with { Database = dir });
            // The predicate limits the conversion to this test's table.
            await ConversionTests.FetchAndConvertAsync(project, t => t.Name.Name == table, output);
            check(dir, table);
        }
        finally
        {
            ConversionTests.PgScalar($"drop table if exists public.{table}");
            // The recursive delete removes the written file along with the folder.
            Directory.Delete(dir, true);
        }
    }
}
