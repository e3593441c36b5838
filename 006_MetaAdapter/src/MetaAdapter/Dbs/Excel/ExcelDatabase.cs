/*
 * Treats a folder as a non-relational database whose tables are spreadsheet files, or their
 * worksheets when a file has several. Connect only checks that the folder named in the connection
 * info exists. HandleFile names a single-sheet file's table after the file, and gives each sheet
 * of a larger file a table with the file name as Parent. The size, column and reader methods
 * repeat this rule so the names match. Reading goes through ExcelReader wrapped in a
 * column-selecting reader, and writing goes through ExcelWriter in direct load mode.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using MetaAdapter.Dbs.Excel.NativeExcel;
using Meta;
using Meta.FileStorage;
using Meta.Interfaces;
using Meta.Model;
using Util;
using Util.Extensions;

namespace MetaAdapter.Dbs.Excel;

public class ExcelDatabase : Meta.Database
{
	private bool _connected;
	/// <summary>
	/// These defaults apply to the server-and-name constructor; the ConnInfo constructor replaces
	/// them with the header-row and type-inference settings.
	/// </summary>
	private readonly FileDataOptions _fileDataOptions = new ();

	public ExcelDatabase(Server parentServer, string name) : base(parentServer, name)
	{
	}

	public ExcelDatabase(ConnInfo info) : this(new ExcelServer(info), info.Database)
	{
		Info = info;
		_fileDataOptions = new FileDataOptions(info.FirstRowColumns, info.FileDataInferring);
	}
		
	/// <summary>
	/// Each entry is appended to a resolved prefix to form one file search pattern in FetchTables.
	/// </summary>
	private static readonly string[] _filesExcelTypes = { StringResolver.GetString(1332226323), StringResolver.GetString(1332226342) };

	/// <summary>
	/// Registers both factories under EngineType.Excel, so it must run before either creates a
	/// spreadsheet database or column.
	/// </summary>
	public static void Creator()
	{
		IDatabase.creators[EngineType.Excel] = info => new ExcelDatabase(info);
		TableColumn.Creator[EngineType.Excel] = (engine, name) => new ExcelColumn(name, engine);
	}

	public override bool IsRelational => false;
	public override bool SupportsForeignKeys => false;
	public override ApproximateTableSizesMode ApproximateTableSizesCapability => ApproximateTableSizesMode.SingleTable;
	public override bool UsesFileStreaming => true;

	public override void Connect()
	{
		var databaseName = ParentServer.Connection.ConnectionInfo.Database;
		// Connected becomes true only when the folder exists; otherwise the method throws and
		// _connected stays false.
		_connected = Directory.Exists(databaseName);

		if (!Connected)
			throw new Exception(StringResolver.GetString(1332226640) + databaseName + StringResolver.GetString(1332242625));
	}

	private bool GetConnectedE()
	{
		var connected = _connected;
		return connected;
	}

	private void SetConnected(bool value)
	{
		_connected = value;
	}

	public override bool Connected => GetConnectedE();

	public override void Disconnect()
	{
		SetConnected(false);
	}

	public override Table FindTable(QualifiedName tableName)
	{
		var table = base.FindTable(tableName);
		// A found table whose FilePath differs from the requested one counts as not found, so
		// same-named tables from different files are kept apart.
		return table == null || table.Name.FilePath != tableName.FilePath ? null : table;
	}

	public override Table NewTable(QualifiedName name)
	{
		var res = new ExcelTable(name, this);
		return res;
	}

	/// <summary>
	/// Rebuilds the list from scratch over the folder's top level only, one pattern at a time.
	/// </summary>
	public override void FetchTables(bool includeViews)
	{
		var dific = new DirectoryInfo(DatabasePath);
		ClearTables();
		foreach (var ext in _filesExcelTypes)
		{
			var excelFiles = dific.GetFiles(StringResolver.GetString(1332226360) + ext);

			foreach (var excelFile in excelFiles)
			{
				HandleFile(excelFile);
			}
		}
	}

	/// <summary>
	/// Lists only the tables of the one file at name.FilePath, discarding the earlier list.
	/// </summary>
	public void FetchTables(QualifiedName name)
	{
		ClearTables();
		var file = new FileInfo(name.FilePath);
		HandleFile(file);
	}

	/// <summary>
	/// Empty files and already listed files are skipped. A file with sheets A and B named Sales
	/// gives tables Sales/A and Sales/B, and a file with no sheets gives none.
	/// </summary>
	private void HandleFile(FileInfo file)
	{
		if (file.Length == 0) return;
		var name = new QualifiedName(Path.GetFileNameWithoutExtension(file.Name), false) { FilePath = file.FullName };
		var table = FindTable(name);
		if (table != null) return;

		var sheets = ExcelReader.ReadWorksheetNames(file.FullName).ToArray();

		if (sheets.Length == 1)
		{
			AddTable(name);
			return;
		}

		foreach (var sheet in sheets)
		{
			var qualifiedName = new QualifiedName(name.Name, sheet);
			AddTable(qualifiedName);
		}
	}

	public override ResultTuple DropTableFile(QualifiedName tableName)
	{
		var databasePath = tableName.FilePath;
		// Deleting the file removes every sheet table of that workbook together. A missing file
		// still reports success.
		if (File.Exists(databasePath)) File.Delete(databasePath);
		return ResultTuple.Success;
	}

	/// <summary>
	/// Each file is counted once, even when several of its sheets are requested, and then all of
	/// its sheets are reported. The result is always marked complete.
	/// </summary>
	public override Task<(bool Success, TableSizeInformation[] Sizes)> GetApproximateTableSizesAsync(QualifiedName[] tableNames)
	{
		if (tableNames == null)
			tableNames = Array.Empty<QualifiedName>();

		var result = new List<TableSizeInformation>();
		var processedFiles = new HashSet<string>();
		foreach (var tableName in tableNames)
		{
			var file = tableName.FilePath;

			if (processedFiles.Contains(file)) continue;
			processedFiles.Add(file);
			var counts = ExcelReader.GetRecordCount(file, _fileDataOptions.ColumnNamesInFirstRow);
			foreach (var (sheetName, count) in counts)
			{
				QualifiedName name;
				if (counts.Length == 1)
				{
					name = tableName;
				}
				else
				{
					name = new QualifiedName(tableName.Parent, sheetName);
				}
				var item = new TableSizeInformation() { Name = name, RecordCount = count };
				result.Add(item);
			}
		}

		return (true, result.ToArray()).ToTask();
	}

	public override Task<long> GetTableRecordCountAsync(QualifiedName name, string whereClause, int timeout = 30)
	{
		throw new NotImplementedException();
	}

	public override void FetchSingleTableColumns(Table table, bool includeViews)
	{
		// Keeps the listed tables. Only the passed table's sheet is read, and its columns take
		// ExcelReader's inferred names and cloned types.
		table.ClearColumns();
		using var reader = new ExcelReader(table.Name.FilePath, _fileDataOptions, null);

		foreach (var sheet in reader.WorksheetNames)
		{
			QualifiedName name;
			if (reader.WorksheetNames.Length == 1)
			{
				name = table.Name;
			}
			else
			{
				name = new QualifiedName(table.Name.Parent, sheet);
			}
			if (name.Name != table.Name.Name) continue;

			reader.SetSheet(sheet);
			reader.InferDataTypes();

			foreach (ExcelColumn column in reader.Columns)
			{
				var c = table.AddColumn(column.Name);
				c.DataType = column.DataType.Clone();
			}
		}
	}

	public override void FetchSingleTableIndexes(Table table)
	{
	}

	public override void FetchSingleTableConstraints(Table table)
	{
	}

	public override IDataReader GetTableReader(QualifiedName tableName, IEnumerable<string> selectedColumnNames, IEnumerable<string> selectedColumnExpressions, string whereClause, int timeout = 30)
	{
		// Only a name with a parent denotes one sheet of a multi-sheet file; a single-sheet file's
		// table passes null.
		var sheet = tableName.HasParent() ? tableName.Name : null;
		IDataReader read = new ExcelReader(tableName.FilePath, _fileDataOptions, sheet);
		// The wrapper narrows the spreadsheet reader to the requested column names.
		var read2 = new ColumnSelectingReader(read, selectedColumnNames.ToArray());
		return read2;
	}

	private string DatabasePath => ParentServer.Connection.ConnectionInfo.Database;

	public override DbDataAdapter GetAdapter(string sql)
	{
		throw new NotImplementedException();
	}

	public override DbCommandBuilder GetCommandBuilder(DbDataAdapter adapter)
	{
		throw new NotImplementedException();
	}

	public override DbCommand GetCommand(string sql, int timeout = 30)
	{
		throw new NotImplementedException();
	}

	public override DbParameter GetParameter(CommandParameter parameter)
	{
		throw new NotImplementedException();
	}
	/// <summary>
	/// Returns false for every column type.
	/// </summary>
	public override bool UseParameterizedDml(ColumnType type)
	{
		return false;
	}

	public override string BasicDescription => DatabasePath;

	protected override DbParameter GetParameter(string name, ParameterDirection parameterDirection, ColumnType dataType, int size)
	{
		throw new NotImplementedException();
	}

	public override LoadMode OptimalLoadMode(IEnumerable<ColumnDataType> dataTypes)
	{
		// Always Direct, which routes loading to GetDirectTableWriter.
		return LoadMode.Direct;
	}

	/// <summary>
	/// Creates an ExcelWriter from the connection info, table name and column layout.
	/// </summary>
	public override IDirectDataWriter GetDirectTableWriter(ConnInfo info, QualifiedName tableName, Meta.Loader.LoaderColumnInfo[] columns, DirectTableWriterInfo writerInfo, string tableCommentSql)
		=> new ExcelWriter(info, tableName, columns);
}
