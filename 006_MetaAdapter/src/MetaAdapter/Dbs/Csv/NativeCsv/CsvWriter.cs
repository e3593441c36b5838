/*
 * Serializes rows as delimited text to a caller's stream, a newly created file, or an in-memory
 * StringBuilder, depending on which constructor is used. Every constructor writes the optional
 * header immediately, so the column array given there fixes the field order of every later row.
 * WriteRow renders each value through CsvEngine.SqlValue, applies the configured quoting and ends
 * the row with the row delimiter. Output stays in writer buffers until Finish or DisposeAsync
 * flushes the writer, then any compression stream, then the base stream.
 */
using System.IO.Compression;
using System.Runtime.CompilerServices;
using System.Text;
using IronSnappy;
using Meta;
using Meta.Interfaces;
using Meta.Loader;
using Meta.Writer;
using Util;
using Util.Helpers;
using Meta.FileStorage;
using Meta.Engines;
using Util.Extensions;

namespace MetaAdapter.Dbs.Csv.NativeCsv;

/// <summary>
/// CSV writer that writes CSV rows to a data stream or a string
/// </summary>
public class CsvWriter : IDirectDataWriter, IAsyncDisposable
{
	private readonly TextWriter _writer;
	private readonly CsvOptions _options;
	private readonly CsvEngine _engine = new();
	private readonly LoaderColumnInfo[] _columns;
	private readonly string _delimiter;
	private readonly Stream? _writeStream;
	private readonly Stream? _compressionStream;
	private string? _fileName;

	/// <summary>
	/// Initializes a new instance of the <see cref="CsvWriter" /> class, writing to the specified stream,
	/// and uses the specified options object.
	/// </summary>
	/// <param name="writeStream">The stream to which CSV output will be written</param>
	/// <param name="columns">The name of the columns to write to the CSV file</param>
	/// <param name="options">A <see cref="CsvOptions"/> object that specifies how the output is written</param>
	public CsvWriter(Stream writeStream, LoaderColumnInfo[] columns, CsvOptions options)
	{
		_writeStream = writeStream;
		_columns = columns;
		_options = options;
		_delimiter = options.Delimiter.ToString();
		// Gzip and Snappy wrap the caller's stream so the text writer feeds the compressor; any
		// other compression setting writes plain text straight to the stream.
		_compressionStream = options.Compression == StorageCompressionType.Gzip
			? new GZipStream(_writeStream, CompressionLevel.Optimal)
			: options.Compression == StorageCompressionType.Snappy
				? Snappy.OpenWriter(_writeStream)
				: null;
		_writer = _compressionStream != null
			? new StreamWriter(_compressionStream, options.Encoding)
			: new StreamWriter(_writeStream, options.Encoding);
		WriteHeader();
	}
	
	/// <summary>
	/// Initializes a new instance of the <see cref="CsvWriter" /> class, writing to the specified file,
	/// and uses the specified options object.
	/// </summary>
	/// <param name="fileName">The name of the file to be written</param>
	/// <param name="columns">The name of the columns to write to the CSV file</param>
	/// <param name="options">A <see cref="CsvOptions" /> object that specifies how the output is written</param>
	public CsvWriter(string fileName, LoaderColumnInfo[] columns, CsvOptions options)
	{
		FileName = fileName;
		_columns = columns;
		_options = options;
		_delimiter = options.Delimiter.ToString();
		// FileMode.Create overwrites an existing file, and no compression stream is created on
		// this path, so the output is plain text.
		_writeStream = new FileStream(fileName, FileMode.Create);
		_writer = new StreamWriter(_writeStream, options.Encoding);
		WriteHeader();
	}

	/// <summary>
	/// Initializes a new instance of the <see cref="CsvWriter" /> class, writing to a string,
	/// and uses the specified options object.
	/// </summary>
	/// <param name="bufferLength">Initialize the interior <see cref="StringBuilder"/> with this length</param>
	/// <param name="columns">The name of the columns to write to the CSV file</param>
	/// <param name="options">A <see cref="CsvOptions" /> object that specifies how the output is written</param>
	public CsvWriter(int bufferLength, LoaderColumnInfo[] columns, CsvOptions options)
	{
		_columns = columns;
		_options = options;
		_delimiter = options.Delimiter.ToString();
		// The length is only the initial capacity; the builder grows as rows are written.
		var sb = new StringBuilder(bufferLength);
		_writer = new StringWriter(sb);
		WriteHeader();
	}

	/// <summary>
	/// Writes the header line to the CSV file, if it has been enabled in the options
	/// </summary>
	private void WriteHeader()
	{
		// Names are always wrapped in double quotes, whatever the Quoting option says, and the
		// last name is followed by the row delimiter.
		if (_options.ColumnNamesInFirstRow)
		{
			for (var i = 0; i < _columns.Length; i++)
			{
				var roc = _columns[i];
				_writer.Write("\"" + roc.Name + "\"");
				_writer.Write(GetTrailingDelimiter(i, _columns.Length));
			}
		}
	}

	/// <summary>
	/// With max 3, indexes 0 and 1 get the field delimiter and index 2 gets the row delimiter,
	/// which closes the line.
	/// </summary>
	private string GetTrailingDelimiter(int index, int max)
	{
		if (index >= max - 1)
			return _options.RowDelimiter;
		return _delimiter;
	}

	/// <summary>
	/// Writes one object as a row to the CSV
	/// </summary>
	/// <param name="values">The column values in an array</param>
	/// <param name="bytesRead">Added for future usage</param>
	public ValueTask WriteRow(object?[] values, long bytesRead)
	{
		// Values are matched to columns by position, so values must not be longer than the column
		// array.
		for (var i = 0; i < values.Length; i++)
		{
			var roc = _columns[i];
			var s = _engine.SqlValue(roc.DataType, roc.NotNull, values[i]);
			WriteCsvString(roc.DataType.Type, s);
			_writer.Write(GetTrailingDelimiter(i, values.Length));
		}

		return ValueTask.CompletedTask;
	}

	private void WriteCsvString(ColumnType columnType, string? value)
	{
		// A null rendering writes nothing, which leaves an empty field between the delimiters.
		if (value == null)
			return;
		// Default quotes only NTEXT values that contain a double quote, the delimiter or a character
		// of the row delimiter, Text quotes every NTEXT value, and All quotes everything; embedded quotes are
		// doubled, so a"b is written as "a""b".
		switch (_options.Quoting)
		{
			case CsvQuoting.None:
				_writer.Write(value);
				break;
			case CsvQuoting.Default:
				var s1 = columnType == ColumnType.NTEXT && (value.ContainsSimple("\"") || value.ContainsSimple((_delimiter + _options.RowDelimiter).ToCharArray()))
					? $"\"{value?.Replace("\"", "\"\"")}\""
					: value;
				_writer.Write(s1);
				break;
			case CsvQuoting.Text:
				var s2 = columnType == ColumnType.NTEXT ? $"\"{value?.Replace("\"", "\"\"")}\""
					: value;
				_writer.Write(s2);
				break;
			case CsvQuoting.All:
				var s3 = $"\"{value?.Replace("\"", "\"\"")}\"";
				_writer.Write(s3);
				break;
			default:
				throw new SwitchExpressionException(_options.Quoting);
		}
	}

	public string? FileName
	{
		get => _fileName;
		set => _fileName = value;
	}

	/// <summary>
	/// If the constructor was called without a file name, then the contents are in a <see cref="StringWriter"/> that's
	/// provided by means of this method.
	/// </summary>
	/// <returns>A <see cref="StringBuilder"/></returns>
	public StringBuilder GetStringBuilder()
	{
		// Valid only for a writer built with a buffer length; a StreamWriter fails the cast with
		// InvalidCastException.
		return ((StringWriter) _writer).GetStringBuilder();
	}


	/// <summary>
	/// For stream-backed writers this is the length of the stream the StreamWriter wraps, so text
	/// still in the writer's buffer is not counted until it is flushed.
	/// </summary>
	public long StreamLength =>
		_writer is StringWriter sw ? sw.GetStringBuilder().Length : ((StreamWriter) _writer).BaseStream.Length;

	private static string GetFileName(IStorage storage, QualifiedName tableName)
	{
		// The name is the sanitized qualified table name, followed by a resolved fixed string and
		// the storage's compression extension.
		return FileHelper.SanitizeFilename($"{tableName}") + StringResolver.GetString(1332326460) + storage.GetCompressionExtension();
	}

	private static string GetFilePath(IStorage storage, string fileName)
	{
		return Path.Combine(storage.StoragePath, fileName);
	}

	public static string GetFullPath(IStorage storage, QualifiedName tableName)
	{
		return GetFilePath(storage, GetFileName(storage, tableName));
	}
	
	/// <summary>
	/// The flush order matters: the writer pushes its text into the compression stream, which must
	/// flush into the base stream before the base stream flushes.
	/// </summary>
	public async ValueTask Finish()
	{
		if (_writer != null)
		{
			await _writer.FlushAsync().HandleNull();
		}
		if (_compressionStream != null)
		{
			await _compressionStream.FlushAsync().HandleNull();
		}

		if (_writeStream != null)
		{
			await _writeStream.FlushAsync().HandleNull();
		}
	}

	/// <summary>
	/// The compression stream is disposed before the base stream so its final data is written
	/// before the base stream closes.
	/// </summary>
	public async ValueTask DisposeAsync()
	{
		await Finish();
		if (_compressionStream is not null) 
			await _compressionStream.DisposeAsync();
		if (_writeStream is not null) 
			await _writeStream.DisposeAsync();
	}
}
