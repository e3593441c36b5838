// ReSharper disable InconsistentNaming

using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Linq;
using System.Threading.Tasks;
using Meta;
using Meta.Interfaces;
using Meta.Model;
using Util;
using Teradata.Client.Provider;
using Util.Extensions;
using TableSizeInformation = Meta.TableSizeInformation;

using Index = Meta.Model.Index;


namespace MetaAdapter.Dbs.Teradata
{
	/// <summary>
	/// Teradata engine adapter. It reads catalog data from the DBC views, maps the DBC
	/// two-character type codes to ColumnType and back, and builds the provider's Td* commands,
	/// parameters and adapters on the server's single shared connection.
	/// </summary>
	public class TeradataDatabase : ParsingDatabase, IDatabaseList
	{
		public TeradataDatabase(Server parentServer, string name) : base(parentServer, name)
		{
		}

		/// <summary>
		/// Goes through a new TeradataServer built from the same info, and only then stores info in
		/// Info, which GetDatabaseList later clones.
		/// </summary>
		public TeradataDatabase(ConnInfo info) : this(new TeradataServer(info), info.Database)
		{
			Info = info;
		}

		// ReSharper disable once UnusedMember.Global
		public static void Creator()
		{
			// Registers factories in static dictionaries keyed by EngineType.Teradata, so a
			// connection info for that engine yields this class and its columns become
			// TeradataColumn; calling it again just overwrites the same entries.
			IDatabase.creators[EngineType.Teradata] = info => new TeradataDatabase(info);
			TableColumn.Creator[EngineType.Teradata] = (engine, name) => new TeradataColumn(name, engine);
		}

		public override bool SupportsPartitions => true;
		public override bool CanReadAllMetadataAtOnce => true;
		public override ApproximateTableSizesMode ApproximateTableSizesCapability => ApproximateTableSizesMode.AllTables;

		/// <summary>
		/// Casts the server's shared connection to the provider type. Every command, adapter and
		/// reader created here runs on this one connection, which Connect opens.
		/// </summary>
		public TdConnection NativeConnection
		{
			get => (TdConnection)ParentServer.Connection.DbConnection;
		}
		public override void Connect()
		{
			// The tunnel is opened before the connection. If choosing the database or opening
			// fails, the tunnel is closed again and the original exception is rethrown, so a
			// failed connect leaves no tunnel running.
			ReopenSshTunnel();
			try
			{
				ParentServer.Connection.UseDatabase(Name.Name);
				ParentServer.Connection.DbConnection.Open();
			}
			catch
			{
				CloseSshTunnel();
				throw;
			}
			// Keeps only the text before the first space of the provider's version string.
			ParentServer.Version = NativeConnection.ServerVersion.Split(' ')[0];
		}

		/// <summary>
		/// Lists every database except a fixed set of system databases, sorted by name.
		/// </summary>
		public string DatabasesListSql =>
@"SELECT DataBaseName FROM DBC.Databases
  WHERE DataBaseName NOT IN('All','Crashdumps','DBC','Default','EXTUSER','LockLogShredder','PUBLIC','SysAdmin','SYSBAR','SYSJDBC','SYSLIB','SYSSPATIAL','SYSUDTLIB','SYSUIF','TD_SYSFNLIB','TD_SYSGPL','TD_SYSXML','TDBCMgmt','TDMaps','TDPUSERREPO','TDQCD','TDStats','Sys_Calendar','SystemFe','Tablesizev','TD_ANALYTICS_DB', 'Containers')
  ORDER BY DataBaseName";


		public virtual IDatabaseList GetDatabase(ConnInfo connInfo)
		{
			return new TeradataDatabase(connInfo);
		}

		public Task<string[]> GetDatabaseList()
		{
			// The copy has Database cleared, so listing databases does not depend on any one
			// database being selected; the list comes from the instance that the virtual
			// GetDatabase returns.
			var cinfo = Info.Clone() with { Database = null };
			return IDatabaseList.GetDatabaseList(GetDatabase(cinfo));
		}

		/// <summary>
		/// Doubles single quotes so a name can sit inside a quoted SQL literal, e.g. O'Brien
		/// becomes O''Brien; null stays null.
		/// </summary>
		private static string SqlLiteral(string value)
		{
			return value?.Replace("'", "''");
		}

	public override void FetchTables(bool includeViews)
	{
		// Starts from an empty table list, then adds every object in DBC.TablesV whose creator is
		// this database's name, named as database.object.
		ClearTables();

		string s = "SELECT DataBaseName || '.' || TVMName AS Name FROM DBC.TablesV WHERE CreatorName = '" + SqlLiteral(Name.Name) + "'";
		using var rdr = GetReader(s);
		while (rdr.Read())
		{
			AddTable(new QualifiedName(rdr[0].ToString(), false));
		}
	}

	public override async Task FetchPartitioning(QualifiedName tableNameFilter = null)
	{
		// With no filter every table's partitioning is reset; with a filter only the matching
		// table is reset, and a name that matches no loaded table resets nothing.
		if (tableNameFilter == null)
		{
			Tables.ForEach(t => t.Partitioning = null);
		}
		else
		{
			var table = FindTable(tableNameFilter);
			if (table != null)
				table.Partitioning = null;
		}

		// Reads index rows of type 'Q', one row per table name, and TableFilter narrows them to
		// the filtered table when one is given.
		string s =
@"SELECT DatabaseName || '.' || TableName
, Max(ColumnName) AS FirstColumn
, Max(CASE WHEN DistinctValue = 2 THEN NULL ELSE ColumnName END) AS SecondColumn
FROM DBC.IndicesV
WHERE Type = 'Q' " + TableFilter(tableNameFilter, null, "DatabaseName") + @"
GROUP BY 1
ORDER BY 1";
		await ProcessRecordsSafeAsync(s, (r) =>
		{
			string tableName = ((string)r["Name"]).TrimEnd();
			string createText = (string)r["Expression"];

			// Rows for tables that are not loaded are skipped.
			if (!TryGetTable(tableName, out var table, string.Empty))
				return;

			string tailTrimmer = "quarter(";
			createText = tailTrimmer + createText.Substring(8, createText.Length - 22 - 8);
		});
	}


		public override async Task<(bool Success, TableSizeInformation[] Sizes)> GetApproximateTableSizesAsync(QualifiedName[] tableNames)
		{
			// Sum with GROUP BY 1 folds all CurrentPerm rows of one table into a single byte
			// total, limited to tables created by this database and to the requested names.
			string sql = @"SELECT DataBaseName || '.' || TableName AS Name
, Sum(CurrentPerm) AS Bytes
FROM DBC.TableSizeV
WHERE CreatorName = '" + SqlLiteral(Name.Name) + "' " + GetTableFilterSql(tableNames, "Name", null) + @"
GROUP BY 1";

			var retval = new List<TableSizeInformation>();
			await using var rdr = GetDbReader(sql);
			while (await rdr.ReadAsync())
			{
				// Names are trimmed of trailing padding and then given the engine's case
				// sensitivity, so they compare the same way as names from the other fetch methods.
				var name = new QualifiedName(rdr["Name"].ToString().TrimEnd(), false);
				name = QualifiedName.ParsedCaseSensitivity(name, NameComparisonMode);
				retval.Add(new TableSizeInformation { Name = name, Bytes = rdr["Bytes"].ToLong() });
			}
			// Success is always true here; a failing query throws instead of returning false.
			return (true, retval.ToArray());
		}

		public override async Task<long> GetTableRecordCountAsync(QualifiedName name, string whereClause, int timeout = 30)
		{
			// An empty clause leaves whereLine null, and concatenating null adds nothing. For
			// clause "x > 1" the SQL becomes SELECT Count(*) FROM <expanded name> WHERE x > 1.
			string whereLine = (whereClause.HasContent() ? " WHERE " + whereClause : null);
			return (await ExecuteScalarAsync("SELECT Count(*) FROM " + Expanded(name) + whereLine, timeout)).ToLong();
		}

		public override Table NewTable(QualifiedName name)
		{
			return new TeradataTable(name, this);
		}

		public override void FetchAllTableColumnsAtOnce()
		{
			// Every loaded table loses its columns first, so tables that get no rows end up with
			// none instead of keeping stale ones.
			Tables.ForEach(t => t.ClearColumns());

	// The select list must hold every field FetchSingleTableColumnsData reads. Rows whose Name
	// matches no loaded table are skipped.
	string sql = "SELECT DataBaseName || '.' || TableName AS Name, ColumnName, ColumnType, ColumnLength, DecimalTotalDigits, DecimalFractionalDigits, Nullable, DefaultValue, CommentString, CaseSensitive, ColumnId, MaxProcId FROM DBC.ColumnsV WHERE CreatorName = '" + SqlLiteral(Name.Name) + "'";
			using var rdr = GetReader(sql);
			while (rdr.Read())
			{
				var tableName = new QualifiedName(rdr["Name"].ToString(), false);
				var table = FindTable(tableName);
				if (table != null)
				{
					var col = table.AddColumn((string)rdr["ColumnName"]);
					FetchSingleTableColumnsData(rdr, table, col);
				}
			}
		}

		public override void FetchSingleTableColumns(Table table, bool includeViews)
		{
			// Same fields as the bulk query, limited to this table, with both names escaped by
			// SqlLiteral.
			string sql = @"SELECT ColumnName, ColumnType, ColumnLength, DecimalTotalDigits, DecimalFractionalDigits, Nullable
	, DefaultValue, CommentString, CaseSensitive, ColumnId, MaxProcId
	FROM DBC.ColumnsV WHERE CreatorName = '" + SqlLiteral(Name.Name) + "' AND TableName = '" + SqlLiteral(table.Name.Name) + "'";
			using var rdr = GetReader(sql);
			while (rdr.Read())
			{
				var col = table.AddColumn(rdr["ColumnName"].ToString());
				FetchSingleTableColumnsData(rdr, table, col);
			}
		}

		/// <summary>
		/// Shared by the single-table and the bulk column fetch, so both map types, sizes,
		/// nullability and defaults the same way.
		/// </summary>
		private void FetchSingleTableColumnsData(IDataReader rdr, Table table, TableColumn retval)
		{
			// DBC marks non-nullable columns with "N"; any other value counts as nullable.
			retval.NotNull = rdr["Nullable"].ToString() == "N";
			retval.Comment = rdr["CommentString"].ToString();
			var dataType = retval.DataType;
			var colType = rdr["ColumnType"].ToString();
			dataType.ColumnType = NameToColumnType(colType);
			// Size comes from one of three sources. TIMESTAMP(6) gets precision 6 and scale 0 from
			// the fractional digits. DECIMAL(10,2) gets precision 10 and scale 2. Types without
			// total digits, such as VARCHAR, take ColumnLength as precision.
			if (dataType.ColumnType == ColumnType.TIMESTAMP)
			{
				dataType.Precision = Convert.ToInt32(rdr["DecimalFractionalDigits"]);
				dataType.Scale = 0;
			}
			else if (!rdr["DecimalTotalDigits"].IsDbNull())
			{
				dataType.Precision = Convert.ToInt32(rdr["DecimalTotalDigits"]);
				if (!rdr["DecimalFractionalDigits"].IsDbNull())
					dataType.Scale = Convert.ToInt32(rdr["DecimalFractionalDigits"]);
			}
			else
			{
				dataType.Precision = Convert.ToInt32(rdr["ColumnLength"]);
			}

			string defaultValue = Util.Helper.AsString(rdr["DefaultValue"]);
			// The engine's parser turns the raw DBC default text into a default for the mapped
			// column type.
			retval.Default = Engine.ParseDefaultValue(defaultValue, retval.DataType.ColumnType);
		}
		
		/// <summary>
		/// Codes are two characters, and one-letter codes keep their trailing space ("I " is I4, "D
		/// " is DECIMAL), so the value must not be trimmed before it gets here. Any code not listed
		/// gives ColumnType.Unknown.
		/// </summary>
		private static ColumnType NameToColumnType(string type)
		{
			switch (type)
			{
				case "AT": return ColumnType.TIME;
				case "BF": return ColumnType.BINARY;
				case "BO": return ColumnType.BLOB;
				case "BV": return ColumnType.VARBINARY;
				case "CF": return ColumnType.CHAR;
				case "CO": return ColumnType.TEXT;
				case "CV": return ColumnType.VARCHAR;
				case "D ": return ColumnType.DECIMAL;
				case "DA": return ColumnType.DATE;
				case "F ": return ColumnType.FLOAT;
				case "FN": return ColumnType.FLOAT;
				case "I ": return ColumnType.I4;
				case "I1": return ColumnType.I1;
				case "I2": return ColumnType.I2;
				case "I8": return ColumnType.I8;
				case "JN": return ColumnType.JSON;
				case "N ": return ColumnType.DECIMAL;
				case "SZ": return ColumnType.TIMESTAMP_WITH_TZ;
				case "TS": return ColumnType.TIMESTAMP;
				case "TZ": return ColumnType.TIME;
				case "UT":
					return ColumnType.XML;
				case "YM": return ColumnType.INTERVAL_YEAR_MONTH;
			}
			return ColumnType.Unknown;
		}

		public override void FetchSingleTableIndexes(Table table)
		{
			table.ClearIndexes();
			// Sorting by IndexName and IndexNumber keeps all rows of one index together, which the
			// loop below relies on.
			string sql = @"SELECT IndexName, UniqueFlag, ColumnName, IndexNumber, IndexType
FROM DBC.IndicesV
WHERE TYPE IN('P', 'S', 'K', 'U') AND DatabaseName = '" + SqlLiteral(Name.Name) + "' AND TableName = '" + SqlLiteral(table.Name.Name) + "' ORDER BY 1, IndexNumber";
			using var rdr = GetReader(sql);
			string indexName = null;
			Index index = null;
			while (rdr.Read())
			{
				// Each index is named tablename!IndexNumber, not by IndexName. Table T with
				// IndexNumber 1 over columns A and B becomes index "T!1" with A then B.
				var thisIndexName = table.Name.Name + '!' + rdr["IndexNumber"];
				string columnName = rdr["ColumnName"].ToString();
				// A new index starts only when the built name changes. IndexType "K" or a unique
				// "P" makes it Primary, otherwise UniqueFlag "Y" makes it Unique; any other index
				// keeps the index's default type.
				if (thisIndexName != indexName)
				{
					index = table.AddIndex(thisIndexName);
					string uniquenessFlag = rdr["UniqueFlag"].ToString();
					string indexKind = rdr["IndexType"].ToString();
					if (indexKind == "K" || (indexKind == "P" && uniquenessFlag == "Y"))
						index.Type = IndexType.Primary;
					else if (uniquenessFlag == "Y")
						index.Type = IndexType.Unique;

					indexName = thisIndexName;
				}
				index.AddColumn(columnName);
			}
		}

		public override void FetchAllIndexesAtOnce()
		{
			// Clears indexes on every loaded table, including tables that get no rows below.
			foreach (var loaded in Tables)
			{
				loaded.ClearIndexes();
			}
			string sql = @"SELECT TableName, IndexName, UniqueFlag, ColumnName, IndexNumber, IndexType
FROM DBC.IndicesV
WHERE TYPE IN('P', 'S', 'K', 'U') AND DatabaseName = '" + SqlLiteral(Name.Name) + "' ORDER BY 1, 2, IndexNumber";
			using var rdr = GetReader(sql);
			string indexName = null;
			Table table = null;
			Index index = null;
			while (rdr.Read())
			{
				string tName = rdr["TableName"].ToString();
				// The table is looked up only when TableName changes. Rows for tables that are not
				// loaded are skipped, and because table stays null they are looked up again on the
				// next row.
				if (table?.Name.Name != tName)
				{
					table = FindTable(tName);
					if (table == null)
						continue;
				}
				// The table name is part of the built index name, so indexName carried over from
				// the previous table never matches the first index of the next one.
				var thisIndexName = tName + '!' + rdr["IndexNumber"];
				string columnName = rdr["ColumnName"].ToString();
				if (thisIndexName != indexName)
				{
					index = table.AddIndex(thisIndexName);
					string uniquenessFlag = rdr["UniqueFlag"].ToString();
					string indexKind = rdr["IndexType"].ToString();
					if (indexKind == "K" || (indexKind == "P" && uniquenessFlag == "Y"))
						index.Type = IndexType.Primary;
					else if (uniquenessFlag == "Y")
						index.Type = IndexType.Unique;

					indexName = thisIndexName;
				}
				index.AddColumn(columnName);
			}
		}

		public override TableIndexInfo[] FetchAllIndexes()
		{
			// Clears the cached list first, so repeated calls do not pile up entries.
			IndexInfos.Clear();
			string sql = @"SELECT TableName, DataBaseName || '.' || IndexName AS Name, UniqueFlag FROM DBC.IndicesV WHERE 1 = 2";
			using var rdr = GetReader(sql);
			while (rdr.Read())
			{
				IndexInfos.Add(new TableIndexInfo { IndexName = rdr["Name"].ToString(), TableName = new QualifiedName(rdr["TableName"].ToString(), false) });

			}
			return IndexInfos.ToArray();
		}

		public override string IndexSql(QualifiedName tableName, string indexName, IndexColumn[] indexColumns, IndexType type, IndexSubType subType)
		{
			// Secondary and unique indexes get Teradata's CREATE [UNIQUE] INDEX name (columns) ON
			// table form, with names passed through Expanded. Primary indexes fall through to the
			// base SQL.
			if (type != IndexType.Primary)
			{
				return "CREATE " + (type == IndexType.Unique ? "UNIQUE " : string.Empty) + "INDEX " + Expanded(indexName) + " (" + Expanded(indexColumns.Select(c => c.Name)) + ") ON " + Expanded(tableName) + ";";
			}
			return base.IndexSql(tableName, indexName, indexColumns, type, subType);
		}

		/// <summary>
		/// Constraints are not read for this engine, so both constraint fetches leave tables
		/// unchanged.
		/// </summary>
		public override void FetchSingleTableConstraints(Table table)
		{
		}

		public override void FetchAllConstraintsAtOnce()
		{
		}

		public override DbDataAdapter GetAdapter(string sql)
		{
			return new TdDataAdapter(sql, NativeConnection);
		}

		public override DbCommandBuilder GetCommandBuilder(DbDataAdapter adapter)
		{
			// The adapter must be a TdDataAdapter, such as the one GetAdapter returns; any other
			// type makes the cast throw.
			return new TdCommandBuilder((TdDataAdapter)adapter);
		}

		public override DbCommand GetCommand(string sql, int timeout = 30)
		{
			return new TdCommand { CommandText = sql, Connection = NativeConnection, CommandTimeout = timeout };
		}

		public override DbParameter GetParameter(CommandParameter parameter)
		{
			// A null value is sent as DBNull.Value, so the provider sends SQL NULL, and the
			// provider type comes from ColumnTypeToNative.
			return new TdParameter(parameter.Name, parameter.Value ?? DBNull.Value) { TdType = ColumnTypeToNative(parameter.Type) };
		}

		protected override DbParameter GetParameter(string name, ParameterDirection direction, ColumnType dataType, int size)
		{
			return new TdParameter(name, ColumnTypeToNative(dataType), size) { Direction = direction };
		}

		public override int ExecuteSql(string sqlCommand, int timeout = 30)
		{
			using var command = GetCommand(sqlCommand, timeout);
			return command.ExecuteNonQuery();
		}

		public override LoadMode OptimalLoadMode(IEnumerable<ColumnDataType> dataTypes)
		{
			// Always loads one row at a time with bound variables, whatever the column types.
			return LoadMode.SingleRowVarBinding;
		}

		public override string ParameterPlaceholder(int index)
		{
			// Every placeholder is a bare "?" whatever the index, so parameters bind by the order
			// they are added.
			return "?";
		}

		/// <summary>
		/// Maps the neutral types onto a few provider types. Booleans and bits become ByteInt, all
		/// text-like types VarChar and all binary and blob types VarByte. Any type not listed gives
		/// (TdType)ushort.MaxValue instead of an exception.
		/// </summary>
		private static TdType ColumnTypeToNative(ColumnType ct)
		{
			switch (ct)
			{
				case ColumnType.BIT: return TdType.ByteInt;
				case ColumnType.BOOLEAN: return TdType.ByteInt;

				case ColumnType.I1: return TdType.ByteInt;
				case ColumnType.I2: return TdType.SmallInt;
				case ColumnType.I3: return TdType.Integer;
				case ColumnType.I4: return TdType.Integer;
				case ColumnType.I8: return TdType.BigInt;

				case ColumnType.UI1: return TdType.Byte;
				case ColumnType.UI2: return TdType.SmallInt;
				case ColumnType.UI3: return TdType.Integer;
				case ColumnType.UI8: return TdType.BigInt;
				case ColumnType.UI4: return TdType.Integer;
				case ColumnType.YEAR: return TdType.Integer;

				case ColumnType.FLOAT: return TdType.Double;
				case ColumnType.DOUBLE: return TdType.Double;
				case ColumnType.TIMESPAN: return TdType.Double;
				case ColumnType.INTERVAL: return TdType.Double;
				case ColumnType.DECIMAL: return TdType.Decimal;
				case ColumnType.MONEY_FRAC2: return TdType.Decimal;
				case ColumnType.MONEY_FRAC4: return TdType.Decimal;
				case ColumnType.SMALLMONEY_mssql: return TdType.Decimal;

				case ColumnType.DATE: return TdType.Date;
				case ColumnType.SMALLDATETIME_mssql: return TdType.Timestamp;
				case ColumnType.DATETIME: return TdType.Timestamp;
				case ColumnType.DATETIME2_mssql: return TdType.Timestamp;
				case ColumnType.TIME: return TdType.Time;
				case ColumnType.TIMESTAMP: return TdType.Timestamp;
				case ColumnType.TIMESTAMP_WITH_TZ: return TdType.TimestampWithZone;
				case ColumnType.TIMESTAMP_BIN: return TdType.Timestamp;

				case ColumnType.CHAR: return TdType.Char;
				case ColumnType.VARCHAR: return TdType.VarChar;
				case ColumnType.NCHAR: return TdType.Char;
				case ColumnType.NVARCHAR: return TdType.VarChar;

				case ColumnType.TINYTEXT_mysql: return TdType.VarChar;
				case ColumnType.MEDIUMTEXT_mysql: return TdType.VarChar;
				case ColumnType.LONGTEXT_mysql: return TdType.VarChar;
				case ColumnType.VARCHARMAX_mssql: return TdType.VarChar;
				case ColumnType.LONG_ora: return TdType.VarChar;
				case ColumnType.NTEXT: return TdType.VarChar;
				case ColumnType.NVARCHARMAX_mssql: return TdType.VarChar;
				case ColumnType.TEXT: return TdType.VarChar;
				case ColumnType.XML: return TdType.VarChar;
				case ColumnType.GUID: return TdType.VarChar;

				case ColumnType.VARBINARYMAX_mssql: return TdType.VarByte;
				case ColumnType.ROWID_ora: return TdType.Char;
				case ColumnType.UROWID_ora: return TdType.Char;
				case ColumnType.ENUM: return TdType.VarChar;
				case ColumnType.SET_mysql: return TdType.VarChar;

				case ColumnType.BINARY: return TdType.VarByte;
				case ColumnType.TINYBLOB_mysql: return TdType.VarByte;
				case ColumnType.BLOB: return TdType.VarByte;
				case ColumnType.MEDIUMBLOB_mysql: return TdType.VarByte;
				case ColumnType.LONGBLOB_mysql: return TdType.VarByte;
				case ColumnType.IMAGE_mssql: return TdType.VarByte;
				case ColumnType.RAW_ora: return TdType.VarByte;
				case ColumnType.LONG_RAW_ora: return TdType.VarByte;
				case ColumnType.VARBINARY: return TdType.VarByte;
				default: return (TdType)ushort.MaxValue;
			}
		}

		private void FetchSingleTableConstraintsData(IDataRecord rdr)
		{
			string name = ((string)rdr["Name"]).TrimEnd();
			string createText = (string)rdr["Expression"];
			if (!TryGetTable(name, out var table, string.Empty))
				return;

			string temp = "CHECK (";
			createText = temp + createText.Substring(8, createText.Length - 22 - 8);
		}
	}
}
