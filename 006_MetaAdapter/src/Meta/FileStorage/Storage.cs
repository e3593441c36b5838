/*
 * Provides the shared base for file-based storage targets: subclasses supply the actual file
 * operations, while this class builds names, folders and extension filters from connection
 * settings copied once in the constructor. The Extensions setter combines raw format extensions
 * with the current compression suffix and caches end-of-path predicates, which
 * FilesGetFilteredByExtensions then applies to the subclass's FilesGet listing. Connection
 * validation streams a probe file through a pipe into the subclass's SetWriteStream, then tries to
 * delete it. Static helpers turn qualified table names into sanitized file names and directory
 * paths.
 */
using System.Collections.Frozen;
using System.IO.Pipelines;
using System.Text;
using Meta.ConnInfos;
using Meta.Interfaces;
using Meta.Validators.Storage;
using Util;
using Util.Extensions;

namespace Meta.FileStorage;

public abstract partial class Storage : IStorage, IConnValidation, IDisposable
{
  private static readonly FrozenSet<string> CompressionGzipExtensions = [StorageCompressionType.Gzip.GetExtension()!];

  private static readonly FrozenSet<string> CompressionSnypyExtensions =
    [StorageCompressionType.Snappy.GetExtension()!];

  /// <summary>
  /// The combined set is used to strip compression segments from file names.
  /// </summary>
  private static readonly FrozenSet<string> RawCompressionExtensions =
    [..CompressionGzipExtensions, ..CompressionSnypyExtensions];

  /// <summary>
  /// Raw format extensions as assigned, without compression suffixes; _intExt caches the matching
  /// predicates.
  /// </summary>
  private IEnumerable<string> _ext = [];
  private Predicate<QualifiedName>[] _intExt = [];

  private bool _isDisposed;

  /// <summary>
  /// Settings are copied once, so later changes to the connection info are not seen; StoragePath
  /// stays empty here.
  /// </summary>
  protected Storage(StorageConnInfo storageInfo, EngineType engineType)
  {
    ArgumentNullException.ThrowIfNull(storageInfo);
    _storageInfo = storageInfo;
    EngineType = engineType;
    CompressionType = storageInfo.StorageCompression;
    DataHandling = storageInfo.DataHandling;
    ImportPathStructure = storageInfo.ImportPathStructure;
    IncludeSubdirectories = storageInfo.IncludeSubdirectories;
    SchemaInFileName = storageInfo.SchemaInFileName;
  }

  public abstract StorageType StorageType { get; }

  public abstract string GetStorageName();

  public virtual string GetStorageLocation()
  {
    return GetStorageName();
  }

  public abstract bool Exists();

  public abstract void SetupDirectory(string? subDirectory = null);

  public abstract Task<bool> DirectoryDelete(string subdirectory);

  public abstract Task<bool> FileExists(string fileName);

  public abstract Task<bool> FileDelete(string fileName);

  public abstract string FileGetFullPath(string fileName);

  public abstract IEnumerable<(QualifiedName Name, long Length)> FilesGet(QualifiedName? tableName = null);

  public abstract Stream GetReadStream(string fileName);

  // IStorage's DirectoryCreate and GetWriteStream(string), which the storages override.
  public abstract Task DirectoryCreate(string subdirectory);

  public virtual Stream GetWriteStream(string filePath) => throw new NotSupportedException($"{StorageType} writes through SetWriteStream");

  public abstract (Task task, Stream stream, string tempFilePath) SetWriteStream(string fileName, Stream stream,
    int? maxBytesPerSecond = null);

  public IEnumerable<string> Extensions
  {
    // Parquet ignores the compression setting; otherwise each raw extension gets the compression
    // suffix, e.g. "csv" with Gzip yields "csv.gzip".
    get => EngineType == EngineType.Parquet
      ? _ext
      : CompressionType switch
      {
        StorageCompressionType.None => _ext,
        StorageCompressionType.Gzip => CompressionGzipExtensions.SelectMany(c => _ext.Select(a => $"{a}.{c}")),
        StorageCompressionType.Snappy => CompressionSnypyExtensions.SelectMany(c => _ext.Select(a => $"{a}.{c}"))
      };
    set
    {
      _ext = value;
      // Predicates are built from the suffixed form at assignment time, so CompressionType and
      // EngineType must already be set; changing them later does not update the filter.
      // The extensions carry their leading dot (".csv", ".csv.gz"), so a file path ends with one as it stands.
      _intExt = Extensions.Select(a => (Predicate<QualifiedName>)(q => q.FilePath.EndsWithSimple(a))).ToArray();
    }
  }

  public string? GetCompressionExtension() => GetCompressionExtension(CompressionType);

  public static string? GetCompressionExtension(StorageCompressionType compressionType) =>
    compressionType switch
    {
      StorageCompressionType.None => null,
      StorageCompressionType.Gzip => CompressionGzipExtensions.First(),
      StorageCompressionType.Snappy => CompressionSnypyExtensions.First(),
      _ => null
    };

  public IEnumerable<QualifiedName> FilesGetFilteredByExtensions(QualifiedName? tableName = null)
  {
    return FilesGet(tableName).Select(a => a.Name).FindAny(_intExt);
  }

  protected static QualifiedName? FileRemoveExtensions(QualifiedName fileName)
  {
    // Example: "dbo.orders.csv.gzip" splits into dbo, orders, csv and gzip; gzip is dropped,
    // SkipLast removes csv, and dbo becomes Parent with orders as Name.
    var extensions = fileName.Name.Split('.')
      .Where(a => !a.EqualsAnySimple(RawCompressionExtensions)).SkipLast(1).ToArray();

    // A bare "orders.csv" leaves only one segment, and "orders" alone leaves none, giving the
    // empty name; segments past the second are ignored.
    switch (extensions.Length)
    {
      case 0:
        return QualifiedName.Empty;
      case 1:
      {
        return fileName.WithName(extensions[0]);
      }
      default:
      {
        return fileName.WithParent(extensions[0]).WithName(extensions[1]);
      }
    }
  }

  public static string? SanitizeFilePath(QualifiedName? name)
  {
    // True for a null name as well as an empty one.
    if (name?.IsEmpty() != false)
      return null;

    // Separators inside each part become underscores, so only Path.Combine adds separators; it
    // skips empty parts.
    var trimmed = Path.Combine(name.Parent2.Replace(Path.DirectorySeparatorChar, '_'),
      name.Parent.Replace(Path.DirectorySeparatorChar, '_'), name.Name.Replace(Path.DirectorySeparatorChar, '_'));

    // Every other character that is not a letter, digit or separator becomes '_', e.g. on Windows
    // Parent "dbo" and Name "my table" give "dbo/my_table".
    return new string(trimmed.Select(a => !char.IsLetterOrDigit(a) && a != Path.DirectorySeparatorChar
        ? '_'
        : a)
      .ToArray()).Trim(Path.DirectorySeparatorChar).Trim(Path.PathSeparator).Trim('_').Replace('\\', '/');
  }

  public static string? SanitizeFilePath(string? filePath)
  {
    if (!filePath.HasContent())
      return null;

    return new string(filePath.Select(a => !char.IsLetterOrDigit(a) && a != Path.DirectorySeparatorChar ? '_' : a)
        .ToArray())
      .Trim(Path.PathSeparator).Trim('_').Replace('\\', '/');
  }

  public static string GetFileName(QualifiedName name, bool schemaInFileName)
  {
    // TrimStart removes dots left by empty leading parts, e.g. empty Parent2, Parent "dbo" and
    // Name "t" give "dbo.t"; slashes and tabs become '_' so no folder level is added.
    return (schemaInFileName
      ? $"{name.Parent2}.{name.Parent}.{name.Name}".TrimStart('.')
      : name.Name).Replace('\\', '_').Replace('/', '_').Replace('\t', '_');
  }

  public static string GetTableDirectory(string? directory, DateTime? timestamp, QualifiedName tableName,
    StorageTemperature? temperature, StorageDataHandling dataHandling, int partition = 0)
  {
    // Segments go in the order root, date, temperature, table, partition; each optional one
    // carries its own separator, so a missing one leaves no empty folder.
    var rootDirectory = directory.HasContent() ? $"{directory}/" : null;
    var timestampDir = timestamp.HasValue && dataHandling == StorageDataHandling.FolderPerTableByTimestamp
      ? $"{timestamp:yyyyMMdd}/"
      : null;

    // FolderPerTableClear sanitizes only what ExtractName returns; other modes sanitize the full
    // qualified name with its parents.
    var tableDir = dataHandling == StorageDataHandling.FolderPerTableClear
      ? SanitizeFilePath(tableName?.ExtractName())
      : SanitizeFilePath(tableName);
    // Any value other than Warm goes to the Hot folder.
    var temperatureDir = !temperature.HasValue
      ? null
      : temperature == StorageTemperature.Warm
        ? $"{StorageTemperature.Warm.ToEnumMember()}/"
        : $"{StorageTemperature.Hot.ToEnumMember()}/";
    // Partition 0 or below adds nothing; partition 2 appends "/2" after the table folder.
    var partitionDir = partition > 0 ? $"/{partition}" : null;

    return $"{rootDirectory}{timestampDir}{temperatureDir}{tableDir}{partitionDir}";
  }

  public static string GetExternalTableDirectory(QualifiedName tableName, string? directory = null)
  {
    _ = directory.HasContent();

    var parent = SanitizeFilePath(tableName.Parent);
    // A table name without content falls back to a shortened new Guid, so each such call yields a
    // different folder.
    var table = SanitizeFilePath(tableName.Name) ?? Guid.NewGuid().Shortened();

    return parent.HasContent() ? $"{parent}.{table}" : table;
  }

  public Stream GetFileStream(string filePath)
  {
    // FileMode.Create overwrites an existing file; the caller must dispose the stream.
    return new FileStream(filePath, FileMode.Create);
  }

  /// <inheritdoc />
  /// <remarks>Yes, only encoding is used in the output for now. Could be expanded at any time.</remarks>
  public StreamWriter GetWriteStream(Stream fileStream, Encoding? encoding)
  {
    // Without an encoding the writer uses Encoding.Unicode, that is UTF-16.
    return new StreamWriter(fileStream, encoding ?? Encoding.Unicode);
  }

  Result IConnValidation.ValidateParametersInternal(ConnectionSide a)
  {
    // Unknown engine type uses the shared validator; a known engine gets an engine-specific
    // instance.
    return IConnValidation.AsResult((EngineType == EngineType.Unknown
      ? StorageConnInfoValidator.Validator
      : new StorageConnInfoValidator(EngineType)).Validate(_storageInfo));
  }

  async Task<Result> IConnValidation.ValidateConnectionInternal(ConnectionSide a)
  {
    var fileName = $"{Util.Helper.RandomTablePrefix}{Util.Helper.Shortened(Guid.NewGuid())}.test";

    try
    {
      // The reader side goes to the subclass as its source, while this method writes into the
      // writer side.
      var pipe = new Pipe();
      Stream stream = pipe.Writer.AsStream();
      Stream read = pipe.Reader.AsStream();

      (var task, Stream? writeStream, _) = SetWriteStream(fileName, read);

      // Disposing the writer stream completes the pipe, which is how the reader sees end of data,
      // so this must happen before awaiting task.
      await using (stream)
      {
        await stream.WriteAsync("Storage validation file for DravaTec. You can delete thiss file."u8.ToArray());
        await stream.FlushAsync();
      }

      try
      {
        await task;

        if (writeStream is not null)
          await writeStream.FlushAsync();
      }
      finally
      {
        if (writeStream is not null)
          await writeStream.DisposeAsync();
      }
    }
    catch (Exception ex)
    {
      // Any write failure is rethrown with the storage location and the original as inner
      // exception.
      throw new Exception($"File write to the file '{GetStorageLocation()}' wasn't completed.", ex);
    }

    try
    {
      // A delete failure is only logged, so validation still succeeds and the probe file may
      // remain.
      await FileDelete(fileName);
    }
    catch (Exception e)
    {
      e.DebugLog();
    }

    return Result.Successful;
  }

  protected virtual void Dispose(bool disposing)
  {
    if (_isDisposed)
      return;
    // The flag makes repeat calls no-ops.
    _isDisposed = true;
  }

  public void Dispose()
  {
    Dispose(true);
    GC.SuppressFinalize(this);
  }

  public EngineType EngineType { get; protected set; }

  public bool ImportPathStructure { get; protected set; }

  public bool IncludeSubdirectories { get; protected set; }

  public bool SchemaInFileName { get; protected set; }

  public string StoragePath { get; protected set; } = string.Empty;

  public StorageCompressionType CompressionType { get; set; }

  public StorageDataHandling DataHandling { get; set; }

  public Task Finish(string filePath)
  {
    return Task.CompletedTask;
  }
}

public static class StorageCompressionTypeExdtensions
{
  /// <summary>
  /// The suffix has no leading dot; the Extensions getter adds it.
  /// </summary>
  public static string? GetExtension(this StorageCompressionType compression)
  {
    return compression switch
    {
      StorageCompressionType.None => null,
      StorageCompressionType.Gzip => "gzip",
      StorageCompressionType.Snappy => "snap"
    };
  }
}

public static class StorageFormatTypeExdtensions
{
  public static string? GetExtension(this StorageFormatType storageFormat)
  {
    return storageFormat switch
    {
      StorageFormatType.None => null,
      StorageFormatType.Avro => "avro",
      StorageFormatType.CSV => "csv",
      StorageFormatType.Parquet => "parquet"
    };
  }
}
