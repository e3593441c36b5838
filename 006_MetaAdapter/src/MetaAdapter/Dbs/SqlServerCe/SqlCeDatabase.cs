/*
 * Reads the schema of a SQL Server Compact file into the shared model, creates blank files, and
 * supplies the commands, adapters and parameters the loader uses. The static Creator registers
 * factories so that generic code can build this database and its columns from a ConnInfo. Connect
 * must run first: it points the parent server's shared connection at the file, opens it and
 * records the version. The Fetch methods then fill tables, columns and indexes through GetReader
 * on that connection. During a load, OptimalLoadMode, GetParameter and the before and after hooks
 * shape how rows are written.
 */
using Meta;
using Meta.Extensions;
using Meta.Interfaces;
using Meta.Loader;
using Meta.Model;
using System.Collections;
using System.Data;
using System.Data.Common;
using System.Data.SqlServerCe;
using System.IO;
using Util;
using Util.Extensions;

namespace MetaAdapter.Dbs.SqlServerCe;

public class SqlCeDatabase(Server parentServer, string name) : Database(parentServer, name), IDatabaseList {

#pragma warning disable IL2026, CS0109
	/// <summary>
	/// Keeps the ConnInfo in Info so that DatabaseExists can later check the file path it names.
	/// </summary>
	public SqlCeDatabase(ConnInfo info) : this(new SqlCeServer(info), info.Database) {
#pragma warning restore IL2026, CS0109
		Info = info;
	}

	/// <summary>
	/// Registers under EngineType.SQLCE, so any later lookup by that engine builds a SqlCeDatabase
	/// or SqlCeColumn; it must run before such a lookup.
	/// </summary>
	public static void Creator() {
		IDatabase.creators[EngineType.SQLCE] = (Info) => new SqlCeDatabase(Info);
		TableColumn.Creator[EngineType.SQLCE] = (engine, s) => new SqlCeColumn(s, engine);
	}

	public override bool CanCreateBlankDatabase => true;

	/// <summary>
	/// Casts the parent server's shared connection, so every command below runs on the connection
	/// that Connect opened.
	/// </summary>
	public SqlCeConnection NativeConnection => (SqlCeConnection)ParentServer.Connection.DbConnection;

	public override void Connect() {
		// The database name is applied before Open, so the connection opens the named file.
		ParentServer.Connection.UseDatabase(Name.Name);
		ParentServer.Connection.DbConnection.Open();
		// ServerVersion can only be read once the connection is open.
		string version = NativeConnection.ServerVersion;
		ParentServer.Version = version;
	}

	public override Task<ResultTuple> CreateDatabaseAsync(ConnInfo info, Action<(string started, string succeeded)>? callback = null) {
		// The connection string comes from the current connection, not from the info argument, so
		// the file created is the one this database already names.
		SqlCeEngine en = new(((SqlCeConn)ParentServer.Connection).GetConnectionString());
		en.CreateDatabase();
		return ResultTuple.SuccessTask;
	}

	public override Table NewTable(QualifiedName name) => new SqlCeTable(name, this);

	public override void FetchTables(bool includeViews) {
		// Existing entries are cleared first, so calling this twice does not list a table twice.
		ClearTables();
		using IDataReader r = GetReader("SELECT TABLE_NAME from information_schema.tables", 30);
		while (r.Read())
			AddTable(new QualifiedName(r["TABLE_NAME"].ToString()!));
	}

	public override void FetchSingleTableColumns(Table table, bool includeViews) {
		// Ordering by ORDINAL_POSITION adds the columns in their declared order.
		string sql =
			"SELECT COLUMN_NAME,DATA_TYPE,CHARACTER_MAXIMUM_LENGTH, NUMERIC_PRECISION, NUMERIC_SCALE, IS_NULLABLE, AUTOINC_INCREMENT, AUTOINC_SEED, COLUMN_DEFAULT, CHARACTER_SET_NAME from information_schema.columns where " + table.Name.SqlCondition(Engine,"TABLE_SCHEMA","TABLE_NAME") + " Order by ORDINAL_POSITION";
		table.ClearColumns();
		using IDataReader r = GetReader(sql, 30);
		while (r.Read()) {
			TableColumn tc = table.AddColumn((string)r["COLUMN_NAME"]);

			// Set nullability
			tc.NotNull = (string)r["IS_NULLABLE"] == "NO";

			tc.Collation = r["CHARACTER_SET_NAME"].ToNullableString();
			string dataType = r["DATA_TYPE"].ToString()!;

			tc.ParseTypeName(dataType);

			// The default is parsed after ParseTypeName because parsing needs the column type just
			// set.
			tc.Default = Engine.ParseDefaultValue(r["COLUMN_DEFAULT"].AsString(), tc.DataType.ColumnType);
			ColumnDataType ty = tc.DataType;
			object precisionCharacter = r["CHARACTER_MAXIMUM_LENGTH"];
			object precisionNumber = r["NUMERIC_PRECISION"];
			object scale = r["NUMERIC_SCALE"];
			// Character length is used only for non-numeric types; otherwise numeric precision is
			// used. For example, nvarchar(50) gives Precision 50, and numeric(18,2) gives
			// Precision 18 and Scale 2.
			if (precisionCharacter is not DBNull && !tc.DataType.ColumnType.IsNumber()) {
				ty.Precision = Convert.ToInt32(precisionCharacter);
			} else if (precisionNumber is not DBNull) {
				ty.Precision = Convert.ToInt32(precisionNumber);
			}

			if (scale is not DBNull) {
				ty.Scale = Convert.ToInt32(scale);
			}

			// Correct for autoinc
			tc.Incrementing = r["AUTOINC_INCREMENT"] is not DBNull;
			if (tc.Incrementing) {
				tc.IncrementingSeed = Convert.ToInt32(r["AUTOINC_SEED"]);
				tc.IncrementingIncrement = Convert.ToInt32(r["AUTOINC_INCREMENT"]);
			}

			// A precision of -1 marks an unbounded length, so the type is switched to its MAX
			// variant. For example, varchar with -1 becomes VARCHARMAX_mssql.
			if (ty.ColumnType == ColumnType.VARCHAR && ty.Precision == -1) {
				ty.ColumnType = ColumnType.VARCHARMAX_mssql;
			} else if (ty.ColumnType == ColumnType.NVARCHAR && ty.Precision == -1) {
				ty.ColumnType = ColumnType.NVARCHARMAX_mssql;
			} else if (ty.ColumnType == ColumnType.VARBINARY && ty.Precision == -1) {
				ty.ColumnType = ColumnType.VARBINARYMAX_mssql;
			}
		}
	}

	/// <summary>Read the indexes of a single table.</summary>
	/// <param name="table">Table.</param>
	public override void FetchSingleTableIndexes(Table table) {
		table.ClearIndexes();
		string sql =
			"with indexedTables as (SELECT 0 as IsProcedure, sp.name as TABLE_NAME, sp.type_desc as Type from sys.objects sp INNER JOIN sys.schemas sch on sch.schema_id = sp.schema_id where sp.type in('U', 'V') and sch.name != 'sys' and (sp.type_desc = 'USER_TABLE' AND sp.is_ms_shipped = 0 AND sp.is_published = 0))select c.name as INDEX_NAME, it.TABLE_NAME, it.Type, col.name AS COLUMN_NAME, i.is_primary_key as IS_PRIMARY_KEY ,i.is_unique as IS_UNIQUE, i.is_unique_constraint as IS_UNIQUE_CONSTRAINT, ic.is_descending_key IS_DESCENDING_KEY   from sys.indexes c inner join  sys.indexColumns ic ON (ic.index_id = c.index_id) inner join sys.columns col on (col.object_id = ic.object_id and col.column_id = ic.column_id) inner join indexedTables it on (it.TABLE_NAME = object_name(c.object_id)) where " +
			table.Name.SqlCondition(Engine, "TABLE_SCHEMA", "TABLE_NAME")
			+ " and c.is_hypothetical = 0 and ic.is_included_column = 0 ORDER BY TABLE_NAME";
		using IDataReader r = GetReader(sql, 30);
		// Starting from an empty name makes the first row always open a new index.
		string idxName = string.Empty;
		Meta.Model.Index? index = null;
		// Each result row holds one index column. A new Index is started whenever the name differs
		// from the previous row's, and later rows add their columns to it in row order.
		while (r.Read()) {
			string thisIdxName = r["INDEX_NAME"].AsString();
			if (thisIdxName != idxName) {
				index = table.AddIndex(thisIdxName);
				if (Convert.ToBoolean(r["IS_UNIQUE"])) {
					index.Type = IndexType.Unique;
				}
				// This is checked after IS_UNIQUE, so a primary key that is also unique ends up as
				// Primary.
				if (Convert.ToBoolean(r["IS_PRIMARY_KEY"])) {
					index.Type = IndexType.Primary;
				}
				// The sort direction is taken only from the first row of each index.
				index.SubType = Convert.ToBoolean(r["IS_DESCENDING_KEY"]) ? IndexSubType.Descending : IndexSubType.Ascending;
				idxName = thisIdxName;
			}
			index!.AddColumn(r["COLUMN_NAME"].AsString());
		}
	}

	public override TableIndexInfo[] FetchAllIndexes() {
		// The shared IndexInfos list is refilled on each call, and the caller gets an array copy
		// of it.
		IndexInfos.Clear();
		using IDataReader r =
			GetReader(
			"with indexedTables as (SELECT 0 as IsProcedure, sp.name as TABLE_NAME, sp.type_desc as Type from sys.objects sp INNER JOIN sys.schemas sch on sch.schema_id = sp.schema_id where sp.type in('U', 'V') and sch.name != 'sys' and (sp.type_desc = 'USER_TABLE' AND sp.is_ms_shipped = 0 AND sp.is_published = 0))select c.name AS INDEX_NAME, it.TABLE_NAME, it.Type from sys.indexes c inner join  sys.indexColumns ic ON (ic.index_id = c.index_id) inner join sys.columns col on (col.object_id = ic.object_id and col.column_id = ic.column_id) inner join indexedTables it on (it.TABLE_NAME = object_name(c.object_id)) where c.is_hypothetical = 0 and ic.is_included_column = 0 and c.is_unique_constraint = 0 GROUP BY c.name, it.TABLE_NAME, it.Type ORDER BY c.name", 0);
		while (r.Read()) {
			IndexInfos.Add(new TableIndexInfo {
				IndexName = r["INDEX_NAME"].ToString()!,
				TableName = new QualifiedName(r["TABLE_NAME"].ToString()!)
			});
		}

		return IndexInfos.ToArray();
	}

	/// <summary>
	/// No constraints are read, so the table only ends up with an empty constraint list.
	/// </summary>
	public override void FetchSingleTableConstraints(Table table) => table.ClearConstraints();

	public override string SqlToRunBeforeLoad(QualifiedName tableName, IEnumerable<TableColumn> columns) {
		// Returns null when no column is identity or sequence based, so no statement is run before
		// the load.
		if (columns == null || !columns.Any(a => a.Incrementing || a.IncrementingSequence)) return null;
		// The WHERE 1=2 condition matches no rows, so the query returns only the table's shape.
		return "Select * FROM " + Expanded(tableName) + " WHERE 1=2";
	}

	public override async ValueTask<Result> ProcessTableLoadFinished(QualifiedName tableName, IEnumerable<LoaderColumnInfo>? columns = null, long recordCount = 0) {
		string? sqlToRetval = null;
		string? tableExpanded = null;

		if (columns?.Any(a => a.Incrementing) == true) {
			tableExpanded = Expanded(tableName);
			foreach (LoaderColumnInfo? c in columns.Where(a => a.Incrementing)) {
				string cname = Expanded(c.Name);
				// The increment is forced to at least 1. For example, 0 or -5 becomes 1.
				long inc = Math.Max(1, c.IncrementingIncrement);
				// Each statement's ErrorMessage is appended to one string, which becomes the message
				// of the returned Result.
				ResultTuple res = await ExecuteSqlSafeAsync($"ALTER TABLE {tableExpanded} ALTER COLUMN {cname} IDENTITY ({recordCount + inc}, {inc})");
				sqlToRetval += res.ErrorMessage;
			}
		}

		return Result.FromMessage(sqlToRetval);
	}

	/// <summary>
	/// A database file has no catalog of sibling databases, so the list is always empty.
	/// </summary>
	public Task<string[]> GetDatabaseList() => Array.Empty<string?>().ToTask();

	public IDatabaseList GetDatabase(ConnInfo connInfo) => new SqlCeDatabase(connInfo);

	/// <summary>
	/// Existence is only a check that the file in Info.Database is on disk.
	/// </summary>
	public Task<bool> DatabaseExists() => File.Exists(Info.Database).ToTask();

	/// <summary>
	/// Runs on the shared native connection and returns the row count from ExecuteNonQuery.
	/// </summary>
	public override int ExecuteSql(string sqlCommand, int timeout = 30) {
		using var command = new SqlCeCommand(sqlCommand) {
			Connection = NativeConnection
		};
		return command.ExecuteNonQuery();
	}

	public override DbDataAdapter GetAdapter(string sql) => new SqlCeDataAdapter(sql, NativeConnection);

	public override DbCommandBuilder GetCommandBuilder(DbDataAdapter adapter) => new SqlCeCommandBuilder((SqlCeDataAdapter)adapter);

	public override DbCommand GetCommand(string sql, int timeout = 30) => new SqlCeCommand(sql, NativeConnection);

	public override DbParameter GetParameter(CommandParameter parameter) => new SqlCeParameter(parameter.Name, parameter.Value);

	/// <summary>
	/// The model column type is converted through GetSqlDbType, so an unmapped type throws here.
	/// </summary>
	protected override DbParameter GetParameter(string name, ParameterDirection direction, ColumnType dataType, int size) => new SqlCeParameter(name, GetSqlDbType(dataType), size) {
		Direction = direction
	};

	public override LoadMode OptimalLoadMode(IEnumerable<ColumnDataType> dataTypes) {
		// Multi-row loading needs at least version 3.5.0 and no large-object column. For example,
		// a table with a BLOB column gets SingleRowValues.
		bool any = VersionAtLeast("3.5.0") && dataTypes.All(a => !a.ColumnType.IsLargeObject());
		return (any) ? LoadMode.MultiRowSelect : LoadMode.SingleRowValues;
	}

	/// <summary>
	/// Unsigned types are widened to the next larger signed type so their upper values fit; for
	/// example, UI2 up to 65535 exceeds SmallInt and maps to Int. The switch has no default arm, so
	/// any other ColumnType throws SwitchExpressionException.
	/// </summary>
	private static SqlDbType GetSqlDbType(ColumnType ty) => ty switch {
		ColumnType.I1 => SqlDbType.SmallInt,
		ColumnType.UI1 => SqlDbType.SmallInt,
		ColumnType.I2 => SqlDbType.SmallInt,
		ColumnType.UI2 => SqlDbType.Int,
		ColumnType.I3 => SqlDbType.Int,
		ColumnType.UI3 => SqlDbType.Int,
		ColumnType.I4 => SqlDbType.Int,
		ColumnType.YEAR => SqlDbType.BigInt,
		ColumnType.UI4 => SqlDbType.BigInt,
		ColumnType.I8 => SqlDbType.BigInt,
		ColumnType.UI8 => SqlDbType.BigInt,
		ColumnType.FLOAT => SqlDbType.Float,
		ColumnType.DOUBLE => SqlDbType.Float,
		ColumnType.DECIMAL => SqlDbType.Decimal,
		ColumnType.MONEY_FRAC4 => SqlDbType.Money,
		ColumnType.SMALLMONEY_mssql => SqlDbType.SmallMoney,
		ColumnType.DATE => SqlDbType.Date,
		ColumnType.SMALLDATETIME_mssql => SqlDbType.SmallDateTime,
		ColumnType.DATETIME => SqlDbType.DateTime,
		ColumnType.DATETIME2_mssql => SqlDbType.DateTime2,
		ColumnType.TIMESTAMP_WITH_TZ => SqlDbType.DateTimeOffset,
		ColumnType.TIME => SqlDbType.Time,
		ColumnType.TIMESPAN => SqlDbType.Float,
		ColumnType.INTERVAL => SqlDbType.Float,
		ColumnType.TIMESTAMP => SqlDbType.Timestamp,
		ColumnType.TIMESTAMP_BIN => SqlDbType.Timestamp,
		ColumnType.CHAR => SqlDbType.Char,
		ColumnType.NCHAR => SqlDbType.NChar,
		ColumnType.ROWID_ora => SqlDbType.Char,
		ColumnType.UROWID_ora => SqlDbType.Char,
		ColumnType.VARCHAR => SqlDbType.VarChar,
		ColumnType.ENUM => SqlDbType.VarChar,
		ColumnType.SET_mysql => SqlDbType.VarChar,
		ColumnType.NVARCHAR => SqlDbType.NVarChar,
		ColumnType.BIT => SqlDbType.Bit,
		ColumnType.BOOLEAN => SqlDbType.Bit,
		ColumnType.BINARY => SqlDbType.Binary,
		ColumnType.TINYBLOB_mysql => SqlDbType.Binary,
		ColumnType.BLOB => SqlDbType.Binary,
		ColumnType.MEDIUMBLOB_mysql => SqlDbType.Binary,
		ColumnType.LONGBLOB_mysql => SqlDbType.Binary,
		ColumnType.IMAGE_mssql => SqlDbType.Binary,
		ColumnType.RAW_ora => SqlDbType.Binary,
		ColumnType.LONG_RAW_ora => SqlDbType.Binary,
		ColumnType.VARBINARY => SqlDbType.VarBinary,
		ColumnType.VARBINARYMAX_mssql => SqlDbType.VarBinary,
		ColumnType.TEXT => SqlDbType.Text,
		ColumnType.TINYTEXT_mysql => SqlDbType.Text,
		ColumnType.MEDIUMTEXT_mysql => SqlDbType.Text,
		ColumnType.LONGTEXT_mysql => SqlDbType.Text,
		ColumnType.VARCHARMAX_mssql => SqlDbType.Text,
		ColumnType.LONG_ora => SqlDbType.Text,
		ColumnType.NTEXT => SqlDbType.NText,
		ColumnType.NVARCHARMAX_mssql => SqlDbType.NText,
		ColumnType.GUID => SqlDbType.UniqueIdentifier,
		ColumnType.XML => SqlDbType.Xml
	};
}
