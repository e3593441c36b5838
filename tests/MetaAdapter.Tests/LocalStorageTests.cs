/*
 * Exercises LocalStorage directly, with a StagingFolder inside a temporary folder. One test
 * writes, checks, lists, reads and deletes a single file in that order. The other points the
 * staging folder at an existing file and expects an empty store rather than an exception.
 */
using Meta;
using Meta.ConnInfos;
using MetaAdapter.Storage.Local;
using Xunit;

namespace MetaAdapter.Tests;

/// <summary>Storing and reading files through LocalStorage, in a folder the test makes.</summary>
public sealed class LocalStorageTests : IDisposable
{
    private readonly string _folder = Directory.CreateTempSubdirectory("meta_storage").FullName;

    public void Dispose() => Directory.Delete(_folder, true);

    [Fact]
    public async Task Stores_lists_reads_and_deletes_a_file()
    {
        using var storage = new LocalStorage(new StorageConnInfo { StagingFolder = _folder, StorageType = StorageType.LocalStorage }, EngineType.CSV, "out");

        // Only the write stream takes a full path, built by FileGetFullPath; the other calls take
        // the bare file name.
        await using (var write = storage.GetWriteStream(storage.FileGetFullPath("t.csv")))
        await using (var text = new StreamWriter(write))
            await text.WriteAsync("a,b\n1,2\n");

        Assert.True(await storage.FileExists("t.csv"));
        // FilesGet reports the file as a table name without its .csv extension.
        Assert.Equal(["t"], storage.FilesGet().Select(f => f.Name.Name));
        using (var read = new StreamReader(storage.GetReadStream("t.csv")))
            Assert.Equal("a,b\n1,2\n", await read.ReadToEndAsync());
        // FileDelete returns true for a file it removed, after which FileExists turns false.
        Assert.True(await storage.FileDelete("t.csv"));
        Assert.False(await storage.FileExists("t.csv"));
    }

    [Fact]
    public async Task A_staging_folder_that_cannot_be_made_holds_no_files()
    {
        // A file stands where the staging folder's parent should be, so the folder cannot be made.
        var blocker = Path.Combine(_folder, "blocker");
        File.WriteAllText(blocker, "x");
        using var storage = new LocalStorage(new StorageConnInfo { StagingFolder = blocker, StorageType = StorageType.LocalStorage }, EngineType.CSV, "out");

        // Even though the staging folder cannot exist, both calls return "nothing there" instead
        // of throwing.
        Assert.False(await storage.FileExists("t.csv"));
        Assert.Empty(storage.FilesGet());
    }
}
