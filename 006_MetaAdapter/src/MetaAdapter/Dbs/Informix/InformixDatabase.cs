/*
 * Reads an Informix catalog through the IBM Db2 provider and fills the shared model: tables and
 * schemas from systables, columns from syscolumns, indexes from sysindices, and keys from
 * sysconstraints and sysreferences. Creator registers the factories that build this database and
 * its columns. Connect opens the SSH tunnel and the server's shared connection, then reads the
 * server version. The per-table fetches must run in order: columns first, because index parts are
 * resolved by column position; then indexes; then constraints, which need the referenced table and
 * its primary index already loaded. The rest supplies Db2 commands, adapters, typed parameters and
 * drop statements.
 */
#nullable disable
namespace MetaAdapter.Dbs.Informix
{
	using IBM.Data.Db2;
	using Meta;
	using Meta.Engines;
	using Meta.Interfaces;
	using Meta.Model;
	using Util;
	using System;
	using System.Collections;
	using System.Collections.Generic;
	using System.Data;
	using System.Data.Common;
	using System.Linq;
	public class InformixDatabase : Database
	{
		public InformixDatabase(Server parentServer, string name) : base(parentServer, name) { }
		/// <summary>
		/// Builds its own server from the connection info and keeps the info, which
		/// BasicDescription later reads.
		/// </summary>
		public InformixDatabase(ConnInfo info) : this(new InformixServer(info), info.Database) => Info = info;
		/// <summary>
		/// Midnight of 1 January, year 1, the same instant as DateTime.MinValue.
		/// </summary>
		public static readonly DateTime DateTimeZeroConst = new DateTime(1, 1, 1);
		public static void Creator()
		{
			// Registers both factories under EngineType.Informix, so this must run before shared
			// code builds an Informix database or column.
			IDatabase.creators[EngineType.Informix] = info => new InformixDatabase(info);
			TableColumn.Creator[EngineType.Informix] = (engine, colName) => new InformixColumn(colName, engine);
		}
		/// <summary>
		/// The cast throws InvalidCastException if the server's connection does not wrap a
		/// DB2Connection.
		/// </summary>
		public DB2Connection NativeConnection => (DB2Connection)ParentServer.Connection.DbConnection;
		public override void Connect()
		{
			ReopenSshTunnel();
			try
			{
				ParentServer.Connection.UseDatabase(Name.Name);
				Connect(ParentServer.Connection.DbConnection);
			}
			catch (Exception e)
			{
				Util.Helper.DebugLog(e);
				CloseSshTunnel();
				throw;
			};
			// Runs only after a successful connect, and stores the first version name found as the
			// server version.
			ParentServer.Version = ExecuteScalar("database sysmaster; select first 1 dbv_name from sysdbversion").ToString();
			// For a value shaped x.y.z, MinorVersion comes from y and BuildVersion from z; a part
			// that is not an integer makes Convert.ToInt32 throw while the connection stays open.
			var versionParts = ParentServer.Version.Split('.');
			if (versionParts.Length >= 2)
				ParentServer.MinorVersion = Convert.ToInt32(versionParts[1]);
			if (versionParts.Length >= 3)
				ParentServer.BuildVersion = Convert.ToInt32(versionParts[2]);
		}
		/// <summary>
		/// Opens the server's shared connection object.
		/// </summary>
		private void Connect(DbConnection dbConnection) => ParentServer.Connection.DbConnection.Open();
		/// <summary>
		/// Each call builds a new command on the shared native connection; the default timeout is
		/// 30 seconds.
		/// </summary>
		public override int ExecuteSql(string sqlCommand, int timeout = 30)
		{
			using (var command = new DB2Command(sqlCommand) { Connection = NativeConnection, CommandTimeout = timeout })
				return command.ExecuteNonQuery();
		}
		/// <summary>
		/// includeViews is not passed on, so only rows with tabtype 'T' are listed.
		/// </summary>
		public override void FetchTables(bool includeViews) => FetchTables(this);
		public static void FetchTables(IDatabase db)
		{
			db.ClearTables();
			// Skips catalog rows: tabid below 100, owners starting with SYS, and the owner
			// INFORMIX (LIKE without a wildcard matches exactly). Names and owners are trimmed of
			// padding before becoming a QualifiedName.
			using (var r = db.GetReader("select tabname as table_name, owner as table_schema from systables " +
				"where tabid >= 100 and tabtype = 'T' and owner not like 'SYS%' and owner not like 'INFORMIX'"))
			{
				while (r.Read())
					db.AddTable(new QualifiedName(r[0].ToString().Trim(),
						r[1].ToString().Trim()));
			}
		}
		public override Table NewTable(QualifiedName name) => new InformixTable(name, this);
		public override void FetchSchemas()
		{
			ClearSchemas();
			// UNIQUE collapses owners of many tables into one schema entry each.
			using (var r = GetReader("SELECT UNIQUE OWNER AS TABLE_SCHEMA FROM SYSTABLES WHERE TABID >= 100 " +
				"and owner not like 'SYS%' and owner not like 'INFORMIX';"))
			{
				while (r.Read())
					AddSchema(r["TABLE_SCHEMA"].ToString().Trim());
			}
		}
		public override void FetchSingleTableIndexes(Table table)
		{
			// Clearing first keeps a repeated fetch from adding duplicate indexes.
			table.ClearIndexes();
			FetchTableIndexes(this, table);
		}
		internal static void FetchTableIndexes(IDatabase db, Table table)
		{
			// The engine is only used to quote the table name in the WHERE clauses.
			var engine = new InformixEngine();
			// Selects part1 to part16 as c1 to c16, one slot per possible index column.
			var sqlCommand =
				"database sysmaster; SELECT idxname AS index_name, INDEXTYPE AS type," + String.Join(",",
				from i in Enumerable.Range(1, 16) select $" part{i} AS c{i}") +
				" FROM sysindices t JOIN informix.systables st ON st.tabid = t.tabid WHERE st.tabname = " +
				table.Name.SqlCondition(engine, "'", "'");
			using (var r = db.GetReader(sqlCommand))
			{
				while (r.Read())
				{
					var index = table.AddIndex(r["index_name"].ToString().Trim());
					if (r["type"].ToString().Trim() == "U")
						index.Type = IndexType.Unique;
					// A zero part ends the column list, so the slots after the first zero are
					// never read.
					for (int i = 1; i <= 16; i++)
					{
						var column = Convert.ToInt32(r[$"c{i}"]);
						if (column == 0)
							break;
						// A part holds a 1-based column number, negative for descending, so -2
						// resolves to ColumnNames[1] with Desc. This relies on columns having been
						// fetched in colno order.
						index.AddColumn(table.ColumnNames[Math.Abs(column) - 1],
							column > 0 ? Meta.Model.Index.IndexDirection.Ascending : Meta.Model.Index.IndexDirection.Descending);
					};
				};
			};
			// Second pass: a 'P' constraint names its backing index, which is then re-marked from
			// unique to primary.
			sqlCommand =
				"SELECT sc.constrname AS constr_name, sc.idxname AS index_name FROM sysconstraints sc " +
				"WHERE sc.constrtype = 'P' AND sc.tabid = " +
				"(SELECT tabid FROM systables WHERE tabname = " + table.Name.SqlCondition(engine, "'", "'") + ")";
			using (var r = db.GetReader(sqlCommand))
			{
				while (r.Read())
				{
					var name = r["index_name"].ToString().Trim();
					var index = table.FindIndex(name);
					// A primary constraint whose index was not loaded is only logged, and the
					// table keeps no primary index.
					if (index == null)
						Log.Warning($"Potential primary key constraints {r["constr_name"]} for index {name} not found.");
					else
						index.Type = IndexType.Primary;
				};
			};
		}
		public static void FetchSingleTableConstraints(IDatabase db, Table table)
		{
			var engine = new InformixEngine();
			// Each 'R' row yields the constraint name, the referenced table with its owner, and
			// the name that is looked up among this table's indexes.
			var sqlCommand = @"SELECT c.constrname AS constr_name, c.idxname AS index_name,
 r2.tabname AS fk_table_name, r2.owner AS fk_table_schema 
 FROM sysconstraints c 
 INNER JOIN sysreferences r ON (c.constrid = r.constrid)
 INNER JOIN systables r2 ON (r.ptabid = r2.tabid)
 INNER JOIN sysconstraints sc ON (r.primary = sc.constrid)
 WHERE c.constrtype = 'R' AND c.tabid = " +
				"(SELECT tabid FROM systables WHERE tabname = " + table.Name.SqlCondition(engine, "'", "'") + ")";
			// Constraints are cleared only after the SQL text is built, just before the reader
			// runs.
			table.ClearConstraints();
			using (var r = db.GetReader(sqlCommand))
				while (r.Read())
				{
					var constraintName = r["constr_name"].ToString().Trim();
					var indexName = r["index_name"].ToString().Trim();
					// Needs this table's indexes already fetched; every failed lookup below logs a
					// warning and skips the row, never aborting the fetch.
					var index = table.FindIndex(indexName);
					if (index == null)
					{
						Log.Warning($"Potential foreign key relationship {constraintName} " +
							$"references primary key {indexName} that is not found.");
						continue;
					}
					var tableName = new QualifiedName(r["fk_table_name"].ToString().Trim(),
						r["fk_table_schema"].ToString().Trim());
					// Needs the table list already fetched so the referenced table can be found.
					var fTable = db.FindTable(tableName);
					if (fTable == null)
					{
						Log.Warning($"Potential foreign key relationship {constraintName} " +
							$"references the table {tableName} that is not found.");
						continue;
					}
					// The referenced table's indexes must also be loaded already, or no primary
					// index is found.
					var fIndex = fTable.Indexes.FirstOrDefault(index => index.IsPrimary);
					if (fIndex == null)
					{
						Log.Warning($"Potential foreign key relationship {constraintName} " +
							$"references a table {tableName} without primary key.");
						continue;
					}
					// Columns are paired by position, so both indexes must have the same column
					// count.
					if (index.ColumnCount != fIndex.ColumnCount)
					{
						Log.Warning($"Potential foreign key relationship {constraintName} " +
							$"references an index {index.Name} with an inappropriate number of columns: " +
							$"{fIndex.ColumnCount}.\r\n");
						continue;
					}
					var con = table.AddConstraint(constraintName);
					con.Type = ConstraintType.ForeignKey;
					con.ForeignTableName = tableName;
					// Pairs by position: local columns (a, b) against a primary key (x, y) give
					// a→x and b→y.
					for (int i = 0; i < index.ColumnCount; i++)
						con.AddFkColumn(index.ColumnNames[i], fIndex.ColumnNames[i]);
				}
		}
		public override void FetchSingleTableConstraints(Table table) => FetchSingleTableConstraints(this, table);
		public override void FetchSingleTableColumns(Table table, bool includeViews) => FetchSingleTableColumns(this, table);
		/// <summary>
		/// Ordering by colno makes ColumnNames positions line up with the 1-based column numbers
		/// stored in index parts.
		/// </summary>
		public static void FetchSingleTableColumns(Database db, Table table)
		{
			var engine = new InformixEngine();
			var sqlCommand = @"database sysmaster; SELECT col.colname , col.coltype , col.collength , col.extended_id 
from syscolumns AS col 
JOIN systables AS tab ON tab.tabid = col.tabid 
WHERE tab.tabname = " + table.Name.SqlCondition(engine, "'", "'") + @" order by col.colno";
			table.ClearColumns();
			using (var r = db.GetReader(sqlCommand))
			{
				while (r.Read())
				{
					var column = table.AddColumn(r["colname"].ToString().Trim());
					var columnType = Convert.ToInt32(r["coltype"]);
					var columnExt = Convert.ToInt32(r["extended_id"]);
					// Bit 0x0100 marks NOT NULL and the low byte gives the type: coltype 258
					// (0x102) is a NOT NULL I4.
					column.NotNull = (columnType & 0x0100) != 0;
					column.DataType.ColumnType = GetColumnType(columnType, columnExt);
					var length = Convert.ToInt32(r["collength"]);
					// collength packs precision in the high byte and scale in the low byte: 2562
					// gives precision 10 and scale 2.
					var precision = length / 0x100;
					var scale = length & 0xFF;
					switch (column.DataType.ColumnType)
					{
						case ColumnType.DECIMAL:
						case ColumnType.MONEY_FRAC2:
						case ColumnType.MONEY_FRAC4:
							column.DataType.Precision = precision;
							// A scale byte of 0xFF is stored as scale 0, for example collength
							// 4095 gives precision 15 and scale 0.
							column.DataType.Scale = scale == 0xFF ? 0 : scale;
							break;
						default:
							// For other types the whole collength is kept as the precision.
							column.DataType.Precision = length;
							break;
					}
					// Only low bytes 6, 18 and 53 mark a column as incrementing; GetColumnType
					// maps them to I4, I8 and I8.
					column.Incrementing = new[] { 6, 18, 53 }.Contains(columnType & 0xFF);
				}
			}
		}
		private static ColumnType GetColumnType(int type, int extType)
		{
			// Only the low byte decides the type, so flag bits such as 0x0100 are ignored. Code 41
			// is resolved by the extended id, and codes without a case map to Unknown.
			switch (type & 0xFF)
			{
				case 0:
					return ColumnType.CHAR;
				case 1:
					return ColumnType.I2;
				case 2:
					return ColumnType.I4;
				case 3:
					return ColumnType.DOUBLE;
				case 4:
					return ColumnType.FLOAT;
				case 5:
					return ColumnType.DECIMAL;
				case 6:
					return ColumnType.I4;
				case 7:
					return ColumnType.DATE;
				case 8:
					return ColumnType.MONEY_FRAC2;
				case 10:
					return ColumnType.DATETIME;
				case 11:
					return ColumnType.BLOB;
				case 12:
					return ColumnType.TEXT;
				case 13:
					return ColumnType.VARCHAR;
				case 15:
					return ColumnType.NCHAR;
				case 16:
					return ColumnType.NVARCHAR;
				case 17:
					return ColumnType.I8;
				case 18:
					return ColumnType.I8;
				case 40:
					return ColumnType.VARCHAR;
				case 41:
					switch (extType)
					{
						case 5:
							return ColumnType.BIT;
						case 10:
							return ColumnType.BLOB;
						default:
							return ColumnType.Unknown;
					}
				case 43:
					return ColumnType.VARCHAR;
				case 45:
					return ColumnType.BOOLEAN;
				case 52:
					return ColumnType.I8;
				case 53:
					return ColumnType.I8;
				default:
					return ColumnType.Unknown;
			}
		}
		public override TableIndexInfo[] FetchAllIndexes()
		{
			// The shared IndexInfos list is refilled on each call, and a copy is returned as an
			// array.
			IndexInfos.Clear();
			// The schema comes from a left join to sysdatabases on owner, so it is empty where no
			// database row shares the owner; results are sorted by table name, then index name.
			using (var r = GetReader("database sysmaster; SELECT idxname as index_name, st.dbsname AS TABLE_SCHEMA, t.tabname AS TABLE_NAME " +
				"FROM sysindices idx  LEFT JOIN systables t ON t.tabid = idx.tabid left join informix.sysdatabases st on t.owner = st.owner " +
				"WHERE t.tabid >= 100  and t.owner not like 'SYS%' and t.owner not like 'INFORMIX' ORDER BY table_name, index_name", 0))
				while (r.Read())
					IndexInfos.Add(new TableIndexInfo
					{
						IndexName = r["INDEX_NAME"].ToString(),
						TableName = new QualifiedName(r["TABLE_NAME"].ToString(),
							r["TABLE_SCHEMA"].ToString())
					});
			return IndexInfos.ToArray();
		}
		public override TableFkInfo[] FetchAllForeignKeys()
		{
			// The shared FkInfos list is emptied and refilled, and one entry is added per 'R'
			// constraint.
			FkInfos.Clear();
			using (var r = GetReader("database sysmaster; SELECT t.tabname AS table_name, st.dbsname as table_schema, tp.tabname AS fk_tablename, stp.dbsname AS fk_tableschema, c.constrname AS constraint_name " +
				"FROM sysconstraints c " +
				"INNER JOIN systables t ON c.tabid = t.tabid " +
				"INNER JOIN sysreferences r ON c.constrid = r.constrid " +
				"INNER JOIN systables tp ON r.ptabid = tp.tabid " +
				"left join informix.sysdatabases st on t.owner = st.owner " +
				"left join informix.sysdatabases stp on tp.owner = stp.owner " +
				"WHERE constrtype = 'R' and t.owner not like 'SYS%' and t.owner not like 'INFORMIX' order by table_name", 0))
				while (r.Read())
				{
					var table = new QualifiedName(r["TABLE_NAME"].ToString(),
						r["TABLE_SCHEMA"].ToString());
					var fkTable = new QualifiedName(r["FK_TABLENAME"].ToString(),
						r["FK_TABLESCHEMA"].ToString());
					// Unlike the table names, the constraint name carries the database's
					// NameComparisonMode.
					var constraintName = new QualifiedName(r["CONSTRAINT_NAME"].ToString(), NameComparisonMode);
					FkInfos.Add(new TableFkInfo
					{
						ConstraintName = constraintName,
						TableName = table,
						ForeignTableName = fkTable
					});
				}
			return FkInfos.ToArray();
		}
		public override DbDataAdapter GetAdapter(string sql) => new DB2DataAdapter(sql, NativeConnection);
		public override DbCommandBuilder GetCommandBuilder(DbDataAdapter adapter) =>
			new DB2CommandBuilder((DB2DataAdapter)adapter);
		public override DbCommand GetCommand(string sql, int timeout = 30) =>
			new DB2Command(sql, NativeConnection) { CommandTimeout = timeout };
		/// <summary>
		/// Only the name and value are passed here; type, size and direction are set only by the
		/// protected overload below.
		/// </summary>
		public override DbParameter GetParameter(CommandParameter parameter) =>
			new DB2Parameter(parameter.Name, parameter.Value);
		/// <summary>
		/// The expanded table name is placed between two resolved text fragments.
		/// </summary>
		public override string DropTableDdl(QualifiedName tableName) =>
			StringResolver.GetString(1332237948) + Expanded(tableName) + StringResolver.GetString(1332330969);
		public override void DropDatabase()
		{
			// Connects first if needed and disconnects afterwards, so the call also works without
			// an open connection.
			if (!Connected)
				Connect();
			ExecuteSql(StringResolver.GetString(1332236297));
			// The second statement is built around the database name.
			ExecuteSql(StringResolver.GetString(1332236334) + Name.Name + StringResolver.GetString(1332330370));
			if (Connected)
				Disconnect();
		}
		public override string DropIndexDdl(Meta.Model.Index index)
		{
			// Non-primary indexes use the base DDL; for a primary key the statement is built from
			// the table name, not the index name.
			if (!index.IsPrimary)
				return base.DropIndexDdl(index);
			return StringResolver.GetString(1332314960) + Expanded(index.TableName) + StringResolver.GetString(1332247838);
		}
		/// <summary>
		/// Always single-row binding, whatever the column types are.
		/// </summary>
		public override LoadMode OptimalLoadMode(IEnumerable<ColumnDataType> dataTypes) => LoadMode.SingleRowVarBinding;
		/// <summary>
		/// The index is not used, so every parameter position gets the same text.
		/// </summary>
		public override string ParameterPlaceholder(int index) => StringResolver.GetString(1332245327);
		protected override DbParameter GetParameter(string name, ParameterDirection direction, ColumnType dataType, int size) =>
			new DB2Parameter(name, GetDb2Type(dataType), size) { Direction = direction };
		/// <summary>
		/// Types from other engines go to the nearest Db2 type: CHAR, NCHAR and TEXT become Clob,
		/// GUID becomes VarChar, and unsigned integers move up one size.
		/// </summary>
		private static DB2Type GetDb2Type(ColumnType columnType) => columnType switch
		{
			ColumnType.I1 => DB2Type.Int8,
			ColumnType.UI1 or ColumnType.I2 => DB2Type.SmallInt,
			ColumnType.UI2 or ColumnType.I3 or ColumnType.UI3 or ColumnType.I4 or ColumnType.YEAR => DB2Type.Integer,
			ColumnType.UI4 or ColumnType.I8 or ColumnType.UI8 => DB2Type.BigInt,
			ColumnType.FLOAT => DB2Type.Float,
			ColumnType.DOUBLE or ColumnType.TIMESPAN or ColumnType.INTERVAL => DB2Type.Double,
			ColumnType.DECIMAL => DB2Type.Decimal,
			ColumnType.MONEY_FRAC4 or ColumnType.MONEY_FRAC2 or ColumnType.SMALLMONEY_mssql => DB2Type.Money,
			ColumnType.DATE => DB2Type.Date,
			ColumnType.DATETIME or ColumnType.DATETIME2_mssql or ColumnType.SMALLDATETIME_mssql => DB2Type.DateTime,
			ColumnType.TIME => DB2Type.Time,
			ColumnType.TIMESTAMP or ColumnType.TIMESTAMP_BIN => DB2Type.DateTime,
			ColumnType.CHAR or ColumnType.VARCHARMAX_mssql or ColumnType.NCHAR or ColumnType.NVARCHARMAX_mssql or
				ColumnType.TEXT or ColumnType.NTEXT or ColumnType.LONG_ora => DB2Type.Clob,
			ColumnType.XML => DB2Type.Xml,
			ColumnType.VARCHAR or ColumnType.GUID or ColumnType.ROWID_ora or ColumnType.UROWID_ora => DB2Type.VarChar,
			ColumnType.NVARCHAR => DB2Type.NVarChar,
			ColumnType.BIT or ColumnType.BOOLEAN => DB2Type.Boolean,
			ColumnType.BINARY or ColumnType.VARBINARY or ColumnType.IMAGE_mssql or ColumnType.BLOB or
				ColumnType.RAW_ora or ColumnType.LONG_RAW_ora => DB2Type.Binary,
		};
		/// <summary>
		/// Always returns an empty array; none of the arguments are used.
		/// </summary>
		public static string[] ListDatabases(string server, int port, string username, string password) => new string[0];
		/// <summary>
		/// Gives the server and database name joined by a resolved separator, or just the database
		/// name when no server is set.
		/// </summary>
		public override string BasicDescription =>
			!string.IsNullOrWhiteSpace(Info.Server)
				? string.Concat(Info.Server, StringResolver.GetString(1332342697), Name.Name)
				: Name.Name;
	}
}
