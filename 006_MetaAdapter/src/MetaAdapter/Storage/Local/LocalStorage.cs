/*
 * Keeps data files in a local staging folder, optionally under a subfolder, and serves the base
 * Storage operations from it. SetupDirectory fixes StoragePath and a lazy DirectoryInfo, so the
 * folder is created only on first use through GetSubDirectory. A failed creation leaves that value
 * null. Lookups, listings and read paths resolve against StoragePath, while writes first create
 * any missing parent folders.
 */
using Meta;
using Meta.ConnInfos;
using Meta.Extensions;
using Meta.FileStorage;
using System.IO;
using Util;
using Util.Extensions;

namespace MetaAdapter.Storage.Local;

/// <summary>
/// Implements the Entire storage interface on a local staging folder.
/// </summary>

public class LocalStorage : Meta.FileStorage.Storage
{
    private readonly string _staginFolder;

    /// <summary>
    /// Replaced on every SetupDirectory call, so the folder created always follows the current
    /// StoragePath.
    /// </summary>
    private Lazy<DirectoryInfo> _subDirectory;

    public LocalStorage(StorageConnInfo storageInfo, EngineType engineType, string subDirectory = null) :
        base(storageInfo, engineType)
    {
        _staginFolder = storageInfo.StagingFolder;

        SetupDirectory(subDirectory);
    }

    private DirectoryInfo GetSubDirectory() => _subDirectory.Value;

    /// <summary>
    /// Create local directory if not exists.
    /// </summary>
    private DirectoryInfo CreateSubDirectory()
    {
        try
        {
            Directory.CreateDirectory(StoragePath);
            return new DirectoryInfo(StoragePath);
        }
        catch (Exception e)
        {
            Util.Helper.DebugLog(e);
            // Exists reports false for this null value.
            return null;
        }
    }


    public override bool Exists() => GetSubDirectory()?.Exists ?? false;

    public sealed override void SetupDirectory(string subDirectory = null)
    {
        // For example, staging folder "C:\stage" with subDirectory "exports" gives
        // "C:\stage\exports"; a null or empty subDirectory keeps the staging folder itself.
        StoragePath = subDirectory.HasContent() ? Path.Combine(_staginFolder, subDirectory) : _staginFolder;
        _subDirectory = new Lazy<DirectoryInfo>(CreateSubDirectory);
    }


    // IStorage.DirectoryCreate for a local folder under the storage path.
    public override Task DirectoryCreate(string subdirectory)
    {
        Directory.CreateDirectory(FileGetFullPath(subdirectory));
        return Task.CompletedTask;
    }

    public override Task<bool> DirectoryDelete(string subdirectory)
    {
        // An empty subdirectory selects the whole storage folder for recursive deletion; a folder
        // that does not exist is skipped and true is still returned.
        var dir = GetSubDirectory();
        if (dir is null)
            return true.ToTask();

        var fullSubdirectory = subdirectory.HasContent()
            ? Path.Combine(dir.FullName, subdirectory)
            : dir.FullName;

        if (Directory.Exists(fullSubdirectory))
            Directory.Delete(fullSubdirectory, true);

        return true.ToTask();
    }

    /// <summary>
    /// fileName acts as a search pattern, so wildcards match, and only the top folder is searched.
    /// </summary>
    public override Task<bool> FileExists(string fileName) => (GetSubDirectory()?.EnumerateFiles(fileName).Any() ?? false).ToTask();

    public override Task<bool> FileDelete(string fileName)
    {
        File.Delete(FileGetFullPath(fileName));
        return Task.FromResult(true);
    }

    public override string FileGetFullPath(string fileName) =>
        fileName.HasContent() ? Path.Combine(StoragePath, fileName) : null;

    public override IEnumerable<(QualifiedName Name, long Length)> FilesGet(QualifiedName tableName = null)
    {
        // With SchemaInFileName, Parent "dbo" and Name "Orders" give "dbo.Orders*.*"; an empty
        // Parent gives ".Orders", trimmed to "Orders".
        string fileNamePattern = tableName is null
            ? "*.*"
            : (SchemaInFileName ? string.Concat(tableName.Parent, ".", tableName.Name).TrimStart('.') : tableName.Name) + "*.*";

        SearchOption searchOptions = IncludeSubdirectories ? SearchOption.AllDirectories : SearchOption.TopDirectoryOnly;

        var dir = GetSubDirectory();

        var files = dir?.GetFiles(fileNamePattern, searchOptions) ?? Array.Empty<FileInfo>();

        // Zero-byte files are left out.
        return files
            .Where(file => file.Length > 0)
            .Select(f => (FileRemoveExtensions(new QualifiedName(f.Name) { FilePath = f.FullName }), f.Length));
    }

    public override StorageType StorageType => StorageType.LocalStorage;
    public static (StorageType, Func<StorageConnInfo, EngineType, string, IStorage>) Creator() =>
        (StorageType.LocalStorage, (a, b, dir) => new LocalStorage(a, b, dir));

    public override string GetStorageName() => StoragePath;

    public override Stream GetReadStream(string fileName) => new FileStream(FileGetFullPath(fileName), FileMode.Open, FileAccess.Read, FileShare.Read);

    public override Stream GetWriteStream(string filePath)
    {
        Directory.CreateDirectory(Path.GetDirectoryName(filePath));
        // FileMode.Create overwrites an existing file; FileShare.Read lets readers open it during
        // writing.
        return new FileStream(filePath, FileMode.Create, FileAccess.Write, FileShare.Read);
    }

    public override (Task task, Stream stream, string tempFilePath) SetWriteStream(string fileName, Stream stream, int? maxBytesPerSecond = null)
    {
        string csvFilePath = Path.Combine(StoragePath, fileName);
        var csvWriteStream = GetWriteStream(csvFilePath);
        // The copy task is returned unawaited, with the still-open target stream and its path.
        return (stream.CopyToAsync(csvWriteStream), csvWriteStream, csvFilePath);
    }
}
