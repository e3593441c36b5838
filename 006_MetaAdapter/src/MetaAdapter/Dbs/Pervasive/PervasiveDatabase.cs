/*
 * Implements the Pervasive database: it registers factories for itself and its columns, opens the
 * connection (through an SSH tunnel when configured) and reads schema from the Information_Schema
 * views. Each table's columns are decoded from the engine's numeric type code, flag bits and size
 * into the common column model, and its indexes are rebuilt from rows grouped by name. Commands,
 * parameters and adapters all use the parent server's one PsqlConnection, and commands join the
 * current transaction.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Linq;
using System.Runtime.CompilerServices;
using Meta;
using Meta.Interfaces;
using Meta.Model;
using Pervasive.Data.SqlClient;
using Util;
using Util.Extensions;

namespace MetaAdapter.Dbs.Pervasive
{
	public class PervasiveDatabase : Database
	{
		public PervasiveDatabase(Server parentServer, string name) : base(parentServer, name) { }
		public PervasiveDatabase(ConnInfo info) : this(new PervasiveServer(info), info.Database)
		{
			Info = info;
		}

		/// <summary>
		/// Both factories are keyed by EngineType.Pervasive, so a later call replaces the earlier
		/// entries; each registration has its own empty catch, so a failure in one neither stops
		/// the other nor reaches the caller.
		/// </summary>
		public static void Creator()
		{
			try { IDatabase.creators[EngineType.Pervasive] = info => new PervasiveDatabase(info); } catch { }
			try { Meta.Model.TableColumn.Creator[EngineType.Pervasive] = (engine, name) => new PervasiveColumn(name, engine); } catch { }
		}

		/// <summary>
		/// Sizes 1, 2 and 8 map to their own unsigned types and any other size, including 4, falls
		/// back to UI4, so a size of 3 also becomes UI4.
		/// </summary>
		internal static ColumnType ColumnTypeFromSize(int size) => size switch
		{
			1 => ColumnType.UI1,
			2 => ColumnType.UI2,
			8 => ColumnType.UI8,
			_ => ColumnType.UI4
		};

		public PsqlConnection NativeConnection => (PsqlConnection)ParentServer.Connection.DbConnection;

		/// <summary>
		/// Used only by the protected GetParameter overload; several model types share one provider
		/// type (I3, UI3, I4 and YEAR all become Integer), and any type not listed, such as
		/// Unknown, throws SwitchExpressionException.
		/// </summary>
		private static PsqlDbType MapType(ColumnType type) => type switch
		{
			ColumnType.I1 => PsqlDbType.TinyInt,
			ColumnType.UI1 => PsqlDbType.UTinyInt,
			ColumnType.I2 => PsqlDbType.SmallInt,
			ColumnType.UI2 => PsqlDbType.USmallInt,
			ColumnType.I3 or ColumnType.UI3 or ColumnType.I4 or ColumnType.YEAR => PsqlDbType.Integer,
			ColumnType.UI4 => PsqlDbType.UInteger,
			ColumnType.I8 => PsqlDbType.BigInt,
			ColumnType.UI8 => PsqlDbType.UBigInt,
			ColumnType.FLOAT => PsqlDbType.Float,
			ColumnType.DOUBLE or ColumnType.TIMESPAN or ColumnType.INTERVAL => PsqlDbType.Double,
			ColumnType.DECIMAL => PsqlDbType.Decimal,
			ColumnType.MONEY_FRAC4 or ColumnType.MONEY_FRAC2 or ColumnType.SMALLMONEY_mssql => PsqlDbType.Money,
			ColumnType.DATE => PsqlDbType.Date,
			ColumnType.DATETIME or ColumnType.DATETIME2_mssql or ColumnType.SMALLDATETIME_mssql => PsqlDbType.DateTime,
			ColumnType.TIME => PsqlDbType.Time,
			ColumnType.TIMESTAMP or ColumnType.TIMESTAMP_BIN => PsqlDbType.Timestamp,
			ColumnType.CHAR or ColumnType.NCHAR => PsqlDbType.Char,
			ColumnType.ROWID_ora or ColumnType.UROWID_ora => PsqlDbType.Char,
			ColumnType.VARCHAR or ColumnType.NVARCHAR or ColumnType.ENUM or ColumnType.SET_mysql => PsqlDbType.VarChar,
			ColumnType.BIT or ColumnType.BOOLEAN => PsqlDbType.Bit,
			ColumnType.BINARY or ColumnType.IMAGE_mssql or ColumnType.BLOB or ColumnType.TINYBLOB_mysql
				or ColumnType.MEDIUMBLOB_mysql or ColumnType.LONGBLOB_mysql or ColumnType.RAW_ora
				or ColumnType.LONG_RAW_ora => PsqlDbType.Binary,
			ColumnType.VARBINARY or ColumnType.VARBINARYMAX_mssql => PsqlDbType.LongVarBinary,
			ColumnType.VARCHARMAX_mssql or ColumnType.NVARCHARMAX_mssql or ColumnType.TEXT or ColumnType.TINYTEXT_mysql
				or ColumnType.MEDIUMTEXT_mysql or ColumnType.LONGTEXT_mysql or ColumnType.NTEXT or ColumnType.XML
				or ColumnType.LONG_ora => PsqlDbType.LongVarChar,
			ColumnType.GUID => PsqlDbType.UniqueIdentifier,
			_ => throw new SwitchExpressionException(type)
		};

		public override void Connect()
		{
			//need to do this early just in case it has to bounce off SSH
			ReopenSshTunnel();
			// If selecting the database or opening fails, the tunnel opened above is closed before
			// the exception is rethrown, so no tunnel is left open without a connection.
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

			// Keeps only the first space-separated token of the provider's version string.
			ParentServer.Version = ((DbConnection)NativeConnection).ServerVersion.Split(' ')[0];
		}

		public override int ExecuteSql(string sqlCommand, int timeout = 30)
		{
			using var comm = GetCommand(sqlCommand, timeout);
			return comm.ExecuteNonQuery();
		}

		public override DbDataAdapter GetAdapter(string sql) => new PsqlDataAdapter(sql, NativeConnection);
		public override DbCommandBuilder GetCommandBuilder(DbDataAdapter adapter) => new PsqlCommandBuilder((PsqlDataAdapter)adapter);

		/// <summary>
		/// When Transaction is null the cast yields null and the command runs outside a
		/// transaction; any other transaction type makes the cast throw.
		/// </summary>
		public override DbCommand GetCommand(string sql, int timeout = 30)
		{
			return new PsqlCommand
			{
				CommandText = sql,
				Connection = NativeConnection,
				CommandTimeout = timeout,
				Transaction = (PsqlTransaction)Transaction
			};
		}

		public override DbParameter GetParameter(CommandParameter parameter)
		{
			return new PsqlParameter(parameter.Name, parameter.Value);
		}

		/// <summary>
		/// The index is ignored, so every placeholder is the same '?' and parameters have to be
		/// supplied in placeholder order.
		/// </summary>
		public override string ParameterPlaceholder(int index) => "?";
		protected override DbParameter GetParameter(string name, ParameterDirection direction, ColumnType dataType,
			int size) => new PsqlParameter(name, MapType(dataType), size) { Direction = direction };

		/// <summary>
		/// includeViews is not used: only rows whose TABLE_TYPE is BASE TABLE come back, and the
		/// list is cleared first so repeated calls do not pile up duplicates.
		/// </summary>
		public override void FetchTables(bool includeViews)
		{
			ClearTables();
			const string sqlTables =
				"SELECT TABLE_NAME FROM Information_Schema.TABLES where TABLE_TYPE='BASE TABLE' ORDER BY TABLE_NAME";
			using var reader = GetReader(sqlTables);
			while (reader.Read())
			{
				// Rows with a null name are skipped; other names lose trailing whitespace, the
				// same trimming applied to column and index names.
				if (reader[0] is DBNull) continue;

				AddTable(new QualifiedName(((string)reader[0]).TrimEnd()));
			}
		}

		public override Table NewTable(QualifiedName name) => new PervasiveTable(name, this);

		public override void FetchSingleTableColumns(Table table, bool includeViews)
		{
			// Rows come in ORDINAL_POSITION order, so columns keep their defined order; each
			// column is added before its type is decoded, so a row whose decoding fails still
			// leaves the column in the table.
			var sqlTypes =
				"SELECT TABLE_NAME,FIELD_NAME,FIELD_DATATYPE,FLAGS,FIELD_SIZE,FIELD_DEFAULT,DECIMAL_PLACES"
				+ " FROM Information_Schema.FIELDS WHERE TABLE_NAME=" + table.Name.SqlCondition(Engine, StringResolver.GetString(1332445252)) + " ORDER BY ORDINAL_POSITION";
			table.ClearColumns();
			using var reader = GetReader(sqlTypes);
			while (reader.Read())
			{
				var col = table.AddColumn(Util.Helper.AsString(reader["FIELD_NAME"]).TrimEnd());
				DecodeColumnOfTable(reader, table, col);
			}
		}

		/*
         Flags bit mast can be one of the following:
        0x0002 -	Varying Length
        0x0004 -	Auto-Increment. The Rowver database field uses both the 0x0004 and 0x0100 bit flags.
        0x0008 -	Binary String (valid for CHAR and VARCHAR fields). When this flag is set, string comparisons will
	        be done using the character value rather than collating sequence.
        0x0010 -	Allow Nulls
        0x0020 -	Fixed Length ODBC CHAR type. Will be 0 for NCHAR types.
        0x0040 -	Reserved. Do not use.
        0x0080 -	Unicode. The server stores these fields as Custom Collating Sequence '0' (Binary collating sequence,
	        two bytes per character).
        0x0100 -	Timestamp. The Rowver database field uses both the Auto-Increment (0x0004) and 0x0100 bit flags.
        0x0400 -	Lock. This bit is set when the field is being used by the Enterprise Server for record locking.
        0x0800	- Codepage. FT codepage number is stored in the Precision field when this flag is enabled
        0x1000	-	Blob Type. Varying length field that is fully stored in the data page.
        0x2000	-	There are at least two fields defined as autoincrement. This means that the database driver will read
	        the AUTO_INCREMENT field value from the database engine since it could not guess which field was
	        the actual autoincrement field.
        0x4000	- This field is part of the object identifier for a BTrieve file.

        The Type for a column can be one of the following values:
        Value Description SQLTYPE
        0 -	STRING_TYPE	        SQL_CHAR
        1 -	UNSIGNED_BINARY_TYPE SQL_INTEGER
        2 -	AUTO_TYPE	        SQL_CHAR
        3 -	DATE_TYPE	        SQL_TYPE_DATE
        4 -	TIME_TYPE	        SQL_TYPE_TIME
        5 -	DECIMAL_TYPE	    SQL_NUMERIC
        7 -	LOGICAL_TYPE	    SQL_BIT
        8 -	NUMERIC_TYPE	    SQL_NUMERIC
        9 -	SIGNED_BINARY_TYPE	SQL_SMALLINT
        10 - CURRENCY_TYPE	    SQL_BIGINT
        11 - BASIC_FLOAT_TYPE SQL_DOUBLE
        12 - LSTRING_TYPE SQL_CHAR
        13 - NULLTERM_TYPE SQL_CHAR
        14 - AUTODATE_TYPE SQL_TYPE_TIMESTAMP
        15 - AUTOTIME_TYPE SQL_INTEGER
        16 - BIT_TYPE SQL_BIT
        17 - NUMSA_TYPE SQL_CHAR
        18 - NUMSTS_TYPE SQL_CHAR
        20 - TIMESTAMP_TYPE SQL_TYPE_TIMESTAMP
        21 - VSTRING_TYPE SQL_VARCHAR
        24 - SIGNED_CURRENCY_TYPE SQL_DECIMAL
        40 - AUTOINCREMENT_TYPE SQL_INTEGER (only in PVSW v9.00 and later)
        */
		private void DecodeColumnOfTable(IDataReader reader, Table table, TableColumn col)
		{
			// Any exception while reading or converting a field is logged and swallowed, so the
			// column keeps whatever was set before the failure and loading continues.
			try
			{
				var flags = Convert.ToInt32(reader["FLAGS"]);
				// A field is NotNull only when bit 0x10 is clear: FLAGS 0x12 gives NotNull false,
				// FLAGS 0x02 gives true.
				col.NotNull = (flags & 0X10) == 0;
				var precision = Convert.ToInt32(reader["FIELD_SIZE"]);
				var scale = Convert.ToInt32(reader["DECIMAL_PLACES"]);
				// Bit 0x1000 turns string types 0, 13 and 21 into TEXT or NTEXT instead of CHAR or
				// NVARCHAR.
				var isMemo = (flags & 0X1000) != 0;
				var type = Convert.ToInt32(reader["FIELD_DATATYPE"]);
				var dataType = col.DataType;
				switch (type)
				{
					case 0:
						dataType.ColumnType = isMemo ? ColumnType.TEXT : ColumnType.CHAR;
						col.DataType.Precision = precision;
						break;
					case 1:
						dataType.ColumnType = ColumnTypeFromSize(precision);
						break;
					case 2:
					case 9:
						dataType.ColumnType = precision == 8 ? ColumnType.I8 : ColumnType.I4;
						break;
					case 3:
						dataType.ColumnType = ColumnType.DATE;
						break;
					case 4:
						dataType.ColumnType = ColumnType.TIME;
						break;
					case 5:
					case 6:
						dataType.ColumnType = ColumnType.DECIMAL;
						// FIELD_SIZE is not carried over: a size of 20 gives precision 39 and
						// every other size gives 19, while the scale comes from DECIMAL_PLACES.
						col.DataType.Precision = precision == 20 ? 39 : 19;
						col.DataType.Scale = scale;
						break;
					case 12:
						dataType.ColumnType = ColumnType.TEXT;
						break;
					case 8:
					case 17:
					case 18:
						dataType.ColumnType = ColumnType.DECIMAL;
						col.DataType.Precision = precision;
						col.DataType.Scale = scale;
						break;
					case 10: //CURRENCY
					case 11: //BASIC_FLOAT_TYPE
						dataType.ColumnType = ColumnType.VARCHAR;
						// Types 10 and 11 become text one character shorter than FIELD_SIZE, so a
						// size of 8 gives VARCHAR with precision 7.
						col.DataType.Precision = precision - 1;
						break;
					case 14:
						dataType.ColumnType = ColumnTypeFromSize(precision);
						break;
					case 15:
						dataType.ColumnType = ColumnType.I4;
						// This is the only case that marks a column as incrementing; the
						// auto-increment flag bits are not consulted.
						col.Incrementing = true;
						break;
					case 7:
					case 16:
						dataType.ColumnType = ColumnType.BIT;
						break;
					case 28:
					case 29:
					case 31:
						dataType.ColumnType = ColumnType.DECIMAL;
						col.DataType.Precision = 10;
						col.DataType.Scale = scale;
						break;
					case 19: //MONEY
						dataType.ColumnType = ColumnType.MONEY_FRAC2;
						break;
					case 20:
						dataType.ColumnType = ColumnType.TIMESTAMP;
						break;
					case 13:
					case 21:
						dataType.ColumnType = isMemo ? ColumnType.NTEXT : ColumnType.NVARCHAR;
						break;
					case 30:
						dataType.ColumnType = ColumnType.DATETIME;
						break;
					case 27:
						dataType.ColumnType = ColumnType.GUID;
						break;
					default:
						dataType.ColumnType = ColumnType.Unknown;
						break;
				}
				// Type codes the switch does not handle, such as 22, get Unknown in the default
				// branch and are then stored as TEXT.
				if (col.DataType.IsUnknown)
				{
					col.DataType.ColumnType = ColumnType.TEXT;
				}

				// The literal sequences &#8221 and &#8220 are removed and the result trimmed
				// before the engine parses the default against the decoded type.
				var dflt = Util.Helper.AsString(reader["FIELD_DEFAULT"]).Replace("&#8221", string.Empty)
					.Replace("&#8220", string.Empty).Trim();
				col.Default = Engine.ParseDefaultValue(dflt, dataType.ColumnType);
			}
			catch (Exception e)
			{
				Util.Helper.DebugLog(e);
			}
		}

		/// <summary>
		/// DATE columns have the base expression wrapped in fixed fragments, with a different
		/// middle fragment when targetNotNull is set; other types return the base expression
		/// unchanged.
		/// </summary>
		public override string SqlExpressionColumnStringContent(string columnName, ColumnDataType columnDataType, bool targetNotNull, bool collate=false)
		{
			var stringContent = base.SqlExpressionColumnStringContent(columnName, columnDataType, targetNotNull, collate);
			var stringBuilt = columnDataType.ColumnType == ColumnType.DATE
				? targetNotNull
					? StringResolver.GetString(1332445402) + stringContent + StringResolver.GetString(1332445335) + stringContent + StringResolver.GetString(1332445340)
					: StringResolver.GetString(1332445402) + stringContent + StringResolver.GetString(1332445419) + stringContent + StringResolver.GetString(1332445340)
				: stringContent;
			return stringBuilt;
		}

		public override void FetchSingleTableIndexes(Table table)
		{
			// Rows are ordered by NAME, so all key parts of one index arrive together, and a new
			// Index starts each time the name changes.
			table.ClearIndexes();
			const string sqlIndexes =
				"SELECT NAME, KEYNO, KEYPART, FIELD_NAME FROM Information_Schema.INDEXES WHERE TABLE_NAME="
				+ $"{{0}} ORDER BY NAME";
			var sql = string.Format(sqlIndexes, table.Name.SqlCondition(Engine, StringResolver.GetString(1332446818)));
			using var reader = GetReader(sql);
			string currentIndexName = null;
			Meta.Model.Index tableIndex = null;
			while (reader.Read())
			{
				var indexName = ((string)reader["NAME"]).TrimEnd();
				var columnName = ((string)reader["FIELD_NAME"]).TrimEnd();
				// KEYNO is treated as a bit set and is read only on the first row of each index.
				var flags = Convert.ToInt32(reader["KEYNO"]);
				if (indexName != currentIndexName)
				{
					tableIndex = table.AddIndex(indexName);
					// Bit 0x4000 is checked second and overrides unique, so KEYNO 0x4000 gives
					// Primary while KEYNO 0x0001 leaves the default type.
					if ((flags & 0x0001) == 0)
					{
						tableIndex.Type = IndexType.Unique;
					}

					if ((flags & 0x4000) != 0)
					{
						tableIndex.Type = IndexType.Primary;
					}

					currentIndexName = indexName;
				}
				// Key parts are added in the order the reader returns them.
				tableIndex.AddColumn(columnName);
			}
		}

		public override TableIndexInfo[] FetchAllIndexes()
		{
			IndexInfos.Clear();
			const string sqlIndexes =
				"SELECT NAME, TABLE_NAME, KEYNO, KEYPART, FIELD_NAME FROM Information_Schema.INDEXES ORDER BY NAME";
			using var reader = GetReader(sqlIndexes, 0);
			while (reader.Read())
			{
				// One entry is added per row, so an index over three fields appears three times;
				// the list is cleared first so results from an earlier call are not kept.
				IndexInfos.Add(new TableIndexInfo
				{
					IndexName = reader["NAME"].ToString(),
					TableName = new QualifiedName(reader["TABLE_NAME"].ToString())
				});
			}

			return IndexInfos.ToArray();
		}

		public override void FetchSingleTableConstraints(Table table)
		{
		}

		/// <summary>
		/// Always returns SingleRowValues whatever column types are passed.
		/// </summary>
		public override LoadMode OptimalLoadMode(IEnumerable<ColumnDataType> dataTypes) => LoadMode.SingleRowValues;
	}
}
