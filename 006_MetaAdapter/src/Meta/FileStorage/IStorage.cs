/*
 * Contract for a file storage backend that checks its connection, manages directories and files
 * under StoragePath, lists files as qualified table names, hands out read and write streams, and
 * exposes compression and data-handling settings. It is disposable, so callers own an instance and
 * must dispose it.
 */
using System.Diagnostics.CodeAnalysis;
using Meta.ConnInfos;
using Meta.Interfaces;

namespace Meta.FileStorage;

public interface IStorage : IConnValidation, IDisposable
{
    IEnumerable<string> Extensions { get; set; }

    string GetCompressionExtension();

    Task DirectoryCreate(string subdirectory);

    Task<bool> DirectoryDelete(string subdirectory);

    Task<bool> FileExists(string fileName);

    Task<bool> FileDelete(string fileName);

    /// <summary>
    /// The attribute tells the compiler that a non-null fileName always yields a non-null path.
    /// </summary>
    [return: NotNullIfNotNull(nameof(fileName))]
    string? FileGetFullPath(string? fileName);

    /// <summary>
    /// Each file comes with its length; leaving tableName null requests the full listing rather
    /// than files for one table.
    /// </summary>
    IEnumerable<(QualifiedName Name, long Length)> FilesGet(QualifiedName? tableName = null);
    
    IEnumerable<QualifiedName> FilesGetFilteredByExtensions(QualifiedName? tableName = null);
    
    System.IO.Stream GetReadStream(string fileName);
    
    (Task task, System.IO.Stream stream, string tempFilePath) SetWriteStream(
        string fileName
      , System.IO.Stream stream
      , int? maxBytesPerSecond = null);
    
    System.IO.Stream GetWriteStream(string filePath);
    
    System.IO.StreamWriter GetWriteStream(System.IO.Stream fileStream, System.Text.Encoding? encoding = null);
    EngineType EngineType   { get; }
    StorageType StorageType { get; }
    bool ImportPathStructure { get; }
    bool IncludeSubdirectories { get; }
    bool SchemaInFileName { get; }
    string StoragePath { get; }

    StorageCompressionType CompressionType {get;set;}
    
    StorageDataHandling DataHandling {get;set;}
    string GetStorageName();
    bool Exists();

    void SetupDirectory(string? subDirectory = null);
}
