/*
 * Exposes CSV files in storage as a database for the loader framework. The ConnInfo constructor
 * turns connection settings into one shared CsvOptions, which readers, column discovery and size
 * estimates all reuse. Direct writers instead build their own options from the connection, plus
 * the encoding and compression the caller passes in. Creator must run before the framework can
 * build CSV databases or columns through its registries.
 */
using System.Collections.Immutable;
using System.Runtime.CompilerServices;
using System.Text;
using MetaAdapter.Base.BaseDatabases;
using MetaAdapter.Dbs.Csv.NativeCsv;
using Meta;
using Meta.FileStorage;
using Meta.Interfaces;
using Meta.Loader;
using Meta.Model;
using Util.Extensions;
using System.Data;

namespace MetaAdapter.Dbs.Csv;

public class CsvDatabase(Meta.Server parentServer, string? name = null) : BaseFileDatabase(parentServer, name)
{
	/// <summary>
	/// Uses an empty database name and keeps the default options from the field initializer.
	/// </summary>
	public CsvDatabase() : this(new CsvServer(new ConnInfo(EngineType.CSV)), string.Empty)
	{
	}

	public CsvDatabase(ConnInfo info) : this(new CsvServer(info), info.Database)
	{
		// The field initializer for options has already run, so this assignment replaces the
		// defaults with the connection's settings.
		Info = info;

		options = new CsvOptions
		{
			ColumnNamesInFirstRow = info.FirstRowColumns,
			FileDataInferring = info.FileDataInferring,
			Delimiter = info.CsvSeparator,
			Encoding = GetEncoding(info.Charset),
			RowDelimiter = info.CsvRowDelimiter
		};
	}

	/// <summary>
	/// Holds both directory separator characters and ".csv", so a table can be matched in more than
	/// one form, while Extension returns only the primary separator.
	/// </summary>
	private readonly ImmutableArray<string> Extensions_ = [Path.DirectorySeparatorChar.ToString(), Path.AltDirectorySeparatorChar.ToString(), ".csv"];

	private readonly CsvOptions options = new();

	public static void Creator()
	{
		// Registers factories keyed by engine type, so later lookups for EngineType.CSV create
		// these CSV types.
		IDatabase.creators[EngineType.CSV] = a => new CsvDatabase(a);
		TableColumn.Creator[EngineType.CSV] = (engine, name) => new CsvColumn(name, engine);
	}

	public override bool SupportsIndexes => false;

	public override bool SupportsForeignKeys => false;

	public override ApproximateTableSizesMode ApproximateTableSizesCapability => ApproximateTableSizesMode.AllTables;

	public override string Extension => Path.DirectorySeparatorChar.ToString();

	public override ImmutableArray<string> Extensions => Extensions_;

	public override IDataReader GetTableReader(QualifiedName tableName, IEnumerable<string> selectedColumnNames, IEnumerable<string> selectedColumnExpressions, string whereClause, int timeout = 30)
	{
		CsvReader reader = new(Storage, tableName.FilePath, options);
		// The reader parses the whole file, and the wrapper passes on only the requested column
		// names.
		return new ColumnSelectingReader(reader, selectedColumnNames.ToArray());
	}

	public override IDirectDataWriter GetDirectTableWriter(ConnInfo info, Stream writeStream, Encoding encoding, LoaderColumnInfo[] columns, EngineType? targetEngine = null)
	{
		// Declares a local that hides the shared field. StorageConnInfo must be non-null here,
		// because compression is read from it.
		CsvOptions options = new()
		{
			ColumnNamesInFirstRow = info.FirstRowColumns,
			FileDataInferring = info.FileDataInferring,
			Delimiter = info.CsvSeparator,
			RowDelimiter = info.CsvRowDelimiter,
			Encoding = encoding,
			Compression = info.StorageConnInfo!.StorageCompression
		};

		return new CsvWriter(writeStream, columns, options);
	}

	// Added: the table's own file in the storage (GetTablePath), written as the stream overload writes.
	public override IDirectDataWriter GetDirectTableWriter(ConnInfo info, QualifiedName tableName, LoaderColumnInfo[] columns, DirectTableWriterInfo writerInfo, string tableCommentSql)
		=> GetDirectTableWriter(info, Storage.GetWriteStream(GetTablePath(tableName)), Encoding.UTF8, columns);

	public override Table NewTable(QualifiedName name)
	{
		return new CsvTable(name, this);
	}

	public override string GetTablePath(QualifiedName tableName)
	{
		return CsvWriter.GetFullPath(Storage, tableName);
	}

	public override async Task<long> GetTableRecordCountAsync(QualifiedName name, string? whereClause, int timeout = 30)
	{
		// Reuses the file size estimate, so a missing RecordCount gives 0.
		return await Task.Run(() => CsvReader.GetApproximateSize(Storage, name, options).RecordCount ?? 0);
	}

	public override Task<(bool Success, TableSizeInformation[] Sizes)> GetApproximateTableSizesAsync(params QualifiedName[]? tableNames)
	{
		List<TableSizeInformation> deepReferences = new(tableNames.Length);

		// Estimates tables in parallel. The lock is needed because List is not thread-safe, and
		// results arrive in completion order, not input order.
		Parallel.ForEach(tableNames, a =>
		{
			TableSizeInformation size = CsvReader.GetApproximateSize(Storage, a, options);
			lock (deepReferences) deepReferences.Add(size);
		});

		return (true, deepReferences.ToArray()).ToTask();
	}

	public override void FetchSingleTableColumns(Table table, bool includeViews)
	{
		table.ClearColumns();
		using CsvReader reader = new(Storage, table.Name.FilePath, options);

		foreach (TableColumn column in reader.Columns)
		{
			// Clones each type so the table does not share DataType objects with the reader, which
			// is disposed when the method ends.
			table.AddColumn(column.Name).DataType = column.DataType.Clone();
		}
	}

	private static Encoding GetEncoding(string? input)
	{
		if (input.IsNullOrWhiteSpace()) return Encoding.UTF8;

		// For example, "1252" parses as a code page and is looked up through
		// CodePagesEncodingProvider, and a built-in one such as "28591", for which it returns null,
		// through Encoding. Any other non-numeric name falls back to UTF-8, and so does a lookup
		// that throws.
		Encoding result = Encoding.UTF8;

		if (input.EqualsSimple(Encoding.UTF32.WebName))
		{
			result = Encoding.UTF32;
		}
		else if (int.TryParse(input, out int codePage))
		{
			try
			{
				result = CodePagesEncodingProvider.Instance.GetEncoding(codePage) ?? Encoding.GetEncoding(codePage);
			}
			catch
			{ }
		}

		return result;
	}

	public override string ApplyCasing(string name, bool preserveCaseByDefault, CasingMode casing)
	{
		if (casing is CasingMode.Default)
		{
			// Avoid Directory.Delete 'does not exist or could not be found.' Linux create "TABLE".csv for TABLE and FAIL
			name = name.ToLowerInvariant().Replace(' ', '_');
		}

		return base.ApplyCasing(name, preserveCaseByDefault, casing);
	}

	public override QualifiedName ApplyCasing(QualifiedName name, CasingMode casing)
	{
		if (casing is CasingMode.Default)
		{
			// The string overload lowercases and replaces spaces, so "Order Items" becomes
			// "order_items". The parent segments get the same treatment before the name is rebuilt
			// and passed to the base casing.
			string newName = ApplyCasing(name.Name, false, casing);
			string parent = ApplyCasing(name.Parent, false, casing);

			name = new(parent, newName);
		}

		return base.ApplyCasing(name, casing);
	}
}
