/*
 * Exposes one bucket through the shared storage base class: files are listed, read, uploaded and
 * deleted by object name, with every name placed under a prefix built from the configured
 * directory and an optional subdirectory. Instances are pooled in a static cache keyed by a hash
 * of connection info, engine type and subdirectory, so GetClient and Dispose must be called in
 * matching pairs. The underlying StorageClient is only built on first use and is disposed when the
 * shared count reaches zero or Cleanup runs.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Google.Apis.Storage.v1.Data;
using Google.Cloud.Storage.V1;

using Meta;
using Meta.ConnInfos;
using Meta.FileStorage;
using Meta.FileStorage.GoogleCloud;

using MetaAdapter.Apis.Google;

using MethodBoundaryAspect.Fody.Attributes;

using Util.Extensions;
using Util.MethodBoundary;

using Object = Google.Apis.Storage.v1.Data.Object;

namespace MetaAdapter.Storage.Google;
public partial class GoogleCloudStorage
	: Meta.FileStorage.Storage
{
	public const char PATH_DELIMITER = '/';

	private readonly string _storageName;
	private readonly string _bucketName;
	// The settings the constructor keeps for making the client.
	private readonly GoogleCloudStorageConnInfo _googleCloudStorageConnInfo;
	/// <summary>
	/// Number of GetClient callers sharing this instance; changed only while _semaphore is held.
	/// </summary>
	private int _referenceCount;
	/// <summary>
	/// Lazy so credentials are not resolved until the first storage call; DisposeCore checks
	/// IsValueCreated so disposing never creates a client just to close it.
	/// </summary>
	private Lazy<StorageClient> _storageClient;
	private bool _disposed;
	private readonly int _hashCode;

	private GoogleCloudStorage(StorageConnInfo connInfo, EngineType engineType, string? subDirectory = null)
		: base(connInfo, engineType)
	{
		_referenceCount = 1;
		// Uses the same inputs as GetClient, so Dispose can find this instance's cache entry
		// again.
		_hashCode = GetHashCode(connInfo.GoogleCloudStorageConnInfo, engineType, subDirectory);
		_googleCloudStorageConnInfo = connInfo.GoogleCloudStorageConnInfo;
		_bucketName = _googleCloudStorageConnInfo.BucketName;
		_storageClient = new Lazy<StorageClient>(CreateStorageClient);
		// Example: Directory "exports" and subDirectory "/daily/" give "exports/daily/".
		_storageName = BuildPathPrefix(connInfo.GoogleCloudStorageConnInfo, subDirectory);
	}

	private static readonly Dictionary<int, GoogleCloudStorage> ClientCache = [];
	private static readonly SemaphoreSlim _semaphore = new(1, 1);
	#region Static Methods


	/// <summary>
	/// A cached instance gets its count raised, while a new one starts at 1 from the constructor.
	/// </summary>
	public static GoogleCloudStorage GetClient(StorageConnInfo storageInfo, EngineType engineType, string? subDirectory = null)
	{
		_semaphore.Wait();
		try
		{
			var hash = GetHashCode(storageInfo.GoogleCloudStorageConnInfo, engineType, subDirectory);
			if (!ClientCache.TryGetValue(hash, out var client))
			{
				client = new GoogleCloudStorage(storageInfo, engineType, subDirectory);
				ClientCache[hash] = client;
				return client;
			}
			++client._referenceCount;
			return client;
		}
		finally
		{
			_semaphore.Release();
		}
	}

	/// <summary>
	/// An unknown hash is ignored; at zero or below the client is closed and the entry is dropped.
	/// </summary>
	public static void DisposeStorage(int hashCode)
	{
		_semaphore.Wait();
		if (ClientCache.TryGetValue(hashCode, out var storage))
		{
			--storage._referenceCount;
			if (storage._referenceCount <= 0)
			{
				storage.DisposeCore(true);
				ClientCache.Remove(hashCode);
			}
		}
		_semaphore.Release();
	}

	/// <summary>
	/// Disposes every cached instance whatever its count, so instances still held by callers become
	/// disposed too.
	/// </summary>
	public static void Cleanup()
	{
		_semaphore.Wait();
		Parallel.ForEach(ClientCache.Values, storage =>
		{
			storage.DisposeCore(true);
		});
		ClientCache.Clear();
		_semaphore.Release();
	}

	#endregion Static Methods

	private StorageClient GetStorageClient()
	{
		return _storageClient.Value;
	}

	/// <summary>
	/// Writes an empty "&lt;subdirectory&gt;/.keep" object; for example "/logs/" becomes
	/// "logs/.keep". This name is not prefixed with _storageName.
	/// </summary>
	public override Task DirectoryCreate(string subdirectory)
	{
		// Fake an empty directory
		return GetStorageClient().UploadObjectAsync(_bucketName, $"{subdirectory.Trim(PATH_DELIMITER)}/.keep", "dir", "".ToStream());
	}

	/// <summary>
	/// The string overload of FilesGet applies the prefix, and all deletes run at once; a failing
	/// delete surfaces from WhenAll.
	/// </summary>
	public override async Task<bool> DirectoryDelete(string subdirectory)
	{
		// Delete all objects in the directory
		var objects = await FilesGet(subdirectory);
		var deletes = new List<Task>();
		foreach (var obj in objects)
		{
			deletes.Add(GetStorageClient().DeleteObjectAsync(_bucketName, obj.Name));
		}
		await Task.WhenAll(deletes);
		return true;
	}

	/// <summary>
	/// Returns true only when GetObjectAsync completes; when it throws, the result comes from the
	/// ExceptionHandling aspect.
	/// </summary>
	[ExceptionHandling]
	public override async Task<bool> FileExists(string fileName)
	{
		await GetStorageClient().GetObjectAsync(_bucketName, fileName);
		return true;
	}

	[ExceptionHandling]
	public override async Task<bool> FileDelete(string fileName)
	{
		await GetStorageClient().DeleteObjectAsync(_bucketName, fileName);
		return true;
	}

	public override string FileGetFullPath(string fileName)
	{
		return fileName;
	}

	public override IEnumerable<(QualifiedName Name, long Length)> FilesGet(QualifiedName? tableName = null)
	{
		string? tablePrefix = null;
		if (tableName is not null)
		{
			// Example: Parent "sales" and Name "orders" give "sales.orders"; a null Parent gives
			// ".orders", which is trimmed to "orders". The table filter then requires
			// "sales.orders." at the start of the object name or after a '/'.
			tablePrefix = (SchemaInFileName
				? (tableName.Parent + '.' + tableName.Name).TrimStart('.')
				: tableName.Name) ?? string.Empty;
		}

		// Lists everything under the prefix, including nested objects, which are filtered
		// afterwards.
		var result = GetStorageClient().ListObjects(_bucketName, _storageName);
		var all = new List<Object>();
		foreach (var item in result)
		{
			all.Add(item);
		}

		// Clean up results; proper directory/subdir, proper table (if provided)
		var filteredResult = all
			.Where(o => !o.Name.EndsWithSimple(PATH_DELIMITER))
			.Where(o =>
			{
				if (!IncludeSubdirectories)
				{
					// Keeps only objects directly under the prefix. With "exports/" (length 8),
					// "exports/a.csv" has its last '/' at 7 and is kept, while "exports/x/a.csv"
					// has it at 9 and is dropped.
					return o.Name.LastIndexOf(PATH_DELIMITER) == (_storageName?.Length ?? 0) - 1;
				}
				return true;
			})
			.Where(o => tableName is null || $"{PATH_DELIMITER}{o.Name}".ContainsSimple($"{PATH_DELIMITER}{tablePrefix}."));

		// The QualifiedName comes from the file name minus its extension, FilePath keeps the full
		// object name, and a missing size counts as 0.
		return filteredResult.Select(o => (new QualifiedName(Path.GetFileNameWithoutExtension(o.Name)) { FilePath = o.Name }, (long)(o.Size ?? 0)));
	}

	/// <summary>
	/// Example: "exports/" plus "daily" is trimmed and given a trailing delimiter, which makes
	/// "exports/daily/".
	/// </summary>
	public async Task<Object[]> FilesGet(string? subdirectory = null)
	{
		// Fetch all objects in the bucket
		var results = GetStorageClient().ListObjectsAsync(_bucketName, $"{_storageName}{subdirectory}".Trim(PATH_DELIMITER) + PATH_DELIMITER);
		var all = new List<Object>();
		await foreach (Object evt in results)
		{
			all.Add(evt);
		}
		return [.. all];
	}

	public override Stream GetReadStream(string fileName)
	{
		// Downloads the whole object into memory, then rewinds so callers read it from the start.
		var stream = new MemoryStream();
		GetStorageClient().DownloadObject(_bucketName, fileName, stream);
		stream.Position = 0;
		return stream;
	}

	/// <summary> Backs a new WriteStream </summary>
	/// <param name="fileName">The file or namespace UID of the document, without extension. For File Storage, this includes the container/bucket/path/etc</param>
	/// <returns>A (Task, Stream) tuple. 
	/// The failure TASK is returned and must be awaited after control returns to the adapter AND 
	/// while the STREAM associated to upload is still open</returns>
	public override (Task task, Stream stream, string tempFilePath) SetWriteStream(string fileName, Stream stream, int? maxBytesPerSecond = default)
	{

		// Google has different semantics for replacement; write goes away if not fully flushed. So just use the full file name (include extension);

		//Store relative to the engine
		fileName = GetFileName(fileName);
		// Pass the stream as the upload content
		var uploadTask = GetStorageClient().UploadObjectAsync(_bucketName, fileName, string.Empty, stream);

		// The returned name is the prefixed object name, not the one passed in.
		return (uploadTask, stream, fileName);
	}
	/// <summary>
	/// A null prefix leaves fileName unchanged.
	/// </summary>
	private string GetFileName(string fileName) => _storageName + fileName;

	// A bucket has no folders to make; the object-name prefix of the subdirectory is
	// fixed when the instance is made, as the cache keys instances by it.
	public override void SetupDirectory(string? subDirectory = null) { }

	public bool IsDisposed => _disposed;

	private void SetDisposed(bool value) => _disposed = value;

	protected override void Dispose(bool disposing)
	{
		// Only lowers the shared count, and the client stays open while other holders remain.
		DisposeStorage(_hashCode);
	}

	private void DisposeCore(bool disposing)
	{
		// Guards the client so it is closed once, though base.Dispose runs on every call.
		if (!IsDisposed)
		{
			if (disposing && _storageClient.IsValueCreated)
			{
				GetStorageClient().Dispose();
			}
			SetDisposed(true);
		}
		base.Dispose(disposing);
	}


	public override int GetHashCode()
	{
		return _hashCode;
	}
	public static int GetHashCode(GoogleCloudStorageConnInfo info, EngineType engineType, string? subDirectory = null)
	{
		// HashCode.Combine is seeded per process, so these keys are not stable across runs.
		return HashCode.Combine(info, engineType, subDirectory);
	}

	public override StorageType StorageType => StorageType.GoogleCloudStorage;
	/// <summary>
	/// Registers GetClient as the factory, so every created instance goes through the cache.
	/// </summary>
	public static (StorageType Name, Func<StorageConnInfo, EngineType, string?, IStorage> Creator) Creator() => new(StorageType.GoogleCloudStorage, GetClient);

	public override bool Exists() => true;
	public override string GetStorageName() => _bucketName;

	private StorageClient CreateStorageClient()
	{
		return StorageClient.Create(GoogleCredentialHelper.GetCredential(_googleCloudStorageConnInfo.GoogleCredential));
	}

	internal static string BuildPathPrefix(GoogleCloudStorageConnInfo connInfo, string? subDirectory)
	{
		string result = connInfo.Directory.HasContent() ?
			$"{connInfo.Directory}{PATH_DELIMITER}" : null;
		subDirectory = subDirectory?.Trim(PATH_DELIMITER);
		result = subDirectory.HasContent() ?
			$"{result}{subDirectory}{PATH_DELIMITER}"
			: result;
		return result;
	}
}
