/*
 * Reads and writes MySQL or MariaDB schema through a MySqlConnector connection that ParentServer
 * owns. Connect opens that connection, retrying once over a reopened SSH tunnel, and then caches
 * server state that later calls branch on: version, packet size, local-infile and name case.
 * ReadMetadataAsync runs the fetches in a fixed order, and tables come first because the column,
 * index, constraint and trigger readers find their table by name. Other members turn the model
 * back into DDL, map parameter types, choose a load mode, create and drop databases, and parse
 * ENUM/SET literal lists.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using Meta;
using Meta.Extensions;
using Meta.Interfaces;
using Meta.Model;
using Util;
using Util.Extensions;
using Index = Meta.Model.Index;

namespace MetaAdapter.Dbs.MySql;

public partial class MySqlDatabase : ParsingDatabase, IDatabaseList
{
	/// <summary>
	/// Equals DateTime.MinValue; it is exposed through DateTimeZeroConst and passed as both
	/// timestamps of every trigger added in FetchTriggerDefinitions.
	/// </summary>
	static readonly DateTime ZeroDateTime = new(1, 1, 1);

	/// <summary>
	/// Holds the enum default until Connect runs QueryLowerCaseTableNames, so NameComparisonMode is
	/// only meaningful after a connection has been made.
	/// </summary>
	IdentifierComparisonMode nameComparisonMode;

	/// <summary>
	/// Registers factories under EngineType.MySQL, so the shared code builds this database and
	/// MySqlColumn objects for that engine; it must run before any MySQL connection info is
	/// resolved.
	/// </summary>
	public static void Creator()
	{
		IDatabase.creators[EngineType.MySQL] = info => new MySqlDatabase(info, null);
		TableColumn.Creator[EngineType.MySQL] = (engine, name) => new MySqlColumn(name, engine);
	}

	IdentifierComparisonMode GetNameComparisonMode() => nameComparisonMode;

	void SetNameComparisonMode(IdentifierComparisonMode mode) => nameComparisonMode = mode;

	public override bool CanReadAllMetadataAtOnce => true;
	public override bool CanCreateBlankDatabase => true;
	public override bool SupportsCdcOnAllTables => true;

	public override ApproximateTableSizesMode ApproximateTableSizesCapability
		=> ApproximateTableSizesMode.AllTables;

	/// <summary>
	/// Casts the server's shared DbConnection, so commands, adapters and the version string all use
	/// the same physical connection; a non-MySqlConnector connection throws InvalidCastException
	/// here.
	/// </summary>
	public MySqlConnector.MySqlConnection NativeConnection => (MySqlConnector.MySqlConnection)ParentServer.Connection.DbConnection;

	/// <summary>
	/// The first attempt follows a tunnel reopen. On failure the tunnel is reopened and the attempt
	/// is made once more, and if that also fails the tunnel is closed and the second exception
	/// propagates.
	/// </summary>
	public override void Connect()
	{
		ReopenSshTunnel();

		try
		{
			ParentServer.Connection.UseDatabase(Name.Name);
			ParentServer.Connection.DbConnection.Open();
		}
		catch (Exception ex)
		{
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
		}

		// QueryServerVersion runs first because the version it stores is what the MajorVersion
		// checks below and in the fetch methods test; QueryLowerCaseTableNames sets the comparison
		// mode that table sizes and foreign key names use.
		QueryServerVersion();
		QueryMaxPacketSize();
		QueryLocalInfile();
		QueryLowerCaseTableNames();

		// The statement runs only when MajorVersion is above 3; any failure is only logged, so it
		// never stops Connect.
		if (MajorVersion > 3)
		{
			try
			{
				ExecuteSql($"SET GLOBAL THREADED_COMPRESSION = 1");
			}
			catch (Exception exception)
			{
				Util.Helper.DebugLog(exception, null, "FetchStoredRoutines mysql");
			}
		}

		QueryDetailedVersionInfo();
	}

	public override System.Data.Common.DbCommandBuilder GetCommandBuilder(System.Data.Common.DbDataAdapter adapter) => new MySqlConnector.MySqlCommandBuilder((MySqlConnector.MySqlDataAdapter)adapter);

	/// <summary>
	/// Reopens the shared connection when it is not Open, so callers can issue commands after a
	/// disconnect without calling Connect again; the timeout is in seconds.
	/// </summary>
	public override System.Data.Common.DbCommand GetCommand(string sql, int timeout = 30)
	{
		// Ensure connection is open
		if (NativeConnection.State != System.Data.ConnectionState.Open)
		{
			NativeConnection.Open();
		}
		return new MySqlConnector.MySqlCommand(sql, NativeConnection)
		{
			CommandTimeout = timeout
		};
	}

	/// <summary>
	/// The parameter starts with the type MySqlConnector infers from its value; if assigning the
	/// mapped type throws ArgumentOutOfRangeException, that inferred type is kept.
	/// </summary>
	public override System.Data.Common.DbParameter GetParameter(CommandParameter parameter)
	{
		var result = new MySqlConnector.MySqlParameter(parameter.Name, parameter.Value);
		try
		{
			result.MySqlDbType = GetMySqlType(parameter.Type);
		}
		catch (ArgumentOutOfRangeException)
		{
		}

		return result;
	}

	protected override System.Data.Common.DbParameter GetParameter(string name, System.Data.ParameterDirection direction, ColumnType dataType,
		int size)
	{
		return new MySqlConnector.MySqlParameter(name, GetMySqlType(dataType), size)
		{ Direction = direction };
	}

	/// <summary>
	/// Unsigned types move to the next wider signed type so their full range fits: UI1 maps to
	/// Int16, UI2 to Int32 and UI4 to Int64, while UI8 shares Int64. TIMESPAN and INTERVAL travel
	/// as Double, GUID as Binary, and any type not listed falls to Text.
	/// </summary>
	static MySqlConnector.MySqlDbType GetMySqlType(ColumnType columnType)
	{
		return columnType switch
		{
			ColumnType.UI1 or ColumnType.I1 or ColumnType.I2 => MySqlConnector.MySqlDbType.Int16,
			ColumnType.UI2 or ColumnType.I3 or ColumnType.UI3 or ColumnType.I4 => MySqlConnector.MySqlDbType.Int32,
			ColumnType.YEAR => MySqlConnector.MySqlDbType.Year,
			ColumnType.UI4 or ColumnType.I8 or ColumnType.UI8 => MySqlConnector.MySqlDbType.Int64,
			ColumnType.FLOAT => MySqlConnector.MySqlDbType.Float,
			ColumnType.DOUBLE or ColumnType.TIMESPAN or ColumnType.INTERVAL => MySqlConnector.MySqlDbType.Double,
			ColumnType.DECIMAL => MySqlConnector.MySqlDbType.Decimal,
			ColumnType.MONEY_FRAC4 or ColumnType.MONEY_FRAC2 or ColumnType.SMALLMONEY_mssql => MySqlConnector.MySqlDbType.Decimal,
			ColumnType.DATE => MySqlConnector.MySqlDbType.Date,
			ColumnType.DATETIME or ColumnType.DATETIME2_mssql or ColumnType.SMALLDATETIME_mssql => MySqlConnector.MySqlDbType.DateTime,
			ColumnType.TIME => MySqlConnector.MySqlDbType.Time,
			ColumnType.TIMESTAMP or ColumnType.TIMESTAMP_BIN => MySqlConnector.MySqlDbType.Timestamp,
			ColumnType.CHAR or ColumnType.NCHAR => MySqlConnector.MySqlDbType.VarChar,
			ColumnType.ROWID_ora or ColumnType.UROWID_ora => MySqlConnector.MySqlDbType.VarChar,
			ColumnType.VARCHAR or ColumnType.NVARCHAR or ColumnType.ENUM or ColumnType.SET_mysql => MySqlConnector.MySqlDbType.VarChar,
			ColumnType.BIT or ColumnType.BOOLEAN => MySqlConnector.MySqlDbType.Bit,
			ColumnType.BINARY or ColumnType.GUID => MySqlConnector.MySqlDbType.Binary,
			ColumnType.IMAGE_mssql or ColumnType.BLOB or ColumnType.TINYBLOB_mysql or ColumnType.MEDIUMBLOB_mysql or ColumnType.LONGBLOB_mysql or ColumnType.RAW_ora or ColumnType.LONG_RAW_ora => MySqlConnector.MySqlDbType.Blob,
			ColumnType.VARBINARY or ColumnType.VARBINARYMAX_mssql => MySqlConnector.MySqlDbType.VarBinary,
			_ => MySqlConnector.MySqlDbType.Text,
		};
	}

	/// <summary>
	/// FixConnection runs on any failure before the exception is rethrown, so the caller still sees
	/// the error while the shared connection is reset for the next command.
	/// </summary>
	public override int ExecuteSql(string sqlCommand, int timeout = 30)
	{
		try
		{
			var command = GetCommand(sqlCommand, timeout);
			// Joins the current transaction, as the base PrepareCommand does.
			command.Transaction = (System.Data.Common.DbTransaction)Transaction;
			return command.ExecuteNonQuery();
		}
		catch (Exception)
		{
			FixConnection();
			throw;
		}
	}

	#region Databases

	public string DatabasesListSql => $"SELECT `SCHEMA_NAME` AS `name` FROM `information_schema`.`SCHEMATA`;";

	public virtual IDatabaseList GetDatabase(ConnInfo connInfo)
	{
		return new MySqlDatabase(connInfo, null);
	}

	public Task<string[]> GetDatabaseList()
	{
		// The copy has Database cleared so the listing connection is not bound to one schema; the
		// original Info is left unchanged.
		var info = Info.Clone() with { Database = null };
		return IDatabaseList.GetDatabaseList(GetDatabase(info));
	}

	/// <summary>
	/// Works on a separate connection rather than the shared one, and any exception becomes a
	/// Failure result carrying the message instead of propagating.
	/// </summary>
	public override async Task<Util.ResultTuple> CreateDatabaseAsync(ConnInfo info,
		Action<(string started, string succeeded)> callback = null)
	{
		MySqlConnector.MySqlConnection conn = null;
		try
		{
			// Connect through the system database, as the target database does not exist yet
			var newDbName = info with { Database = "mysql" };

			// Connects to the mysql system schema, because the database named in info does not
			// exist yet and cannot be the connection's default.
			conn = new MySqlConnector.MySqlConnection(MySqlConn.GetConnectionString(newDbName, 15, 0));

			var name = Expanded(info.Database);
			var command = $"CREATE DATABASE {name}";

			// Execute the CREATE DATABASE command
			var mysqlCommand = new MySqlConnector.MySqlCommand(command, conn);
			conn.Open();

			callback?.Invoke(("Creating database", command));
			await mysqlCommand.ExecuteNonQueryAsync();

			// The user setup logs and swallows its own errors, so a failure there does not turn
			// the result into a Failure.
			await setupDatabaseUsers(info, conn, name);

			callback?.Invoke(("Import complete", string.Empty));

			await conn.CloseAsync();

			return Util.ResultTuple.Success;
		}
		catch (Exception ex)
		{
			return Util.ResultTuple.Failure(ex.Message, "CreateDatabaseAsync");
		}
		finally
		{
			if (conn is not null)
			{
				await conn.CloseAsync();
			}
		}
	}

	/// <summary>
	/// Foreign key checks are switched off on the session first, so cross-table references do not
	/// block the drop. Backticks in the name are doubled, which turns a`b into `a``b`; the
	/// connection is closed afterwards because its default database no longer exists.
	/// </summary>
	public override void DropDatabase()
	{
		if (!Connected)
		{
			Connect();
		}

		ExecuteSql("SET FOREIGN_KEY_CHECKS = 0;");
		ExecuteSql("DROP DATABASE `" + Name.Name.Replace("`", "``") + "`");

		if (Connected)
		{
			Disconnect();
		}
	}

	#endregion

	#region Tables

	/// <summary>
	/// Rebuilds the table list from scratch. With includeViews the views are added as tables too,
	/// and every later per-table fetch works on this list.
	/// </summary>
	public override void FetchTables(bool includeViews)
	{
		ClearTables();
		IDataReader reader;
		var isTablesQuery = includeViews ? "table_type IN ('BASE TABLE','VIEW')" : "table_type='BASE TABLE'";
		var sql = $"SELECT `table_name`,`table_comment`,`update_time` as `changed` "
				+ $" FROM `information_schema`.`tables` WHERE `table_schema`='{Escape(Name.Name)}' AND {isTablesQuery}";

		reader = GetReader(sql);

		try
		{
			while (reader.Read())
			{
				var name = reader["table_name"].ToString();
				var comment = reader["table_comment"];
				var table = AddTable(new QualifiedName(name));
				table.Comment = comment.ToNullableString();
			}
		}
		finally
		{
			reader?.Dispose();
		}
	}

	/// <summary>
	/// Size is data length plus index length, so DATA_LENGTH 16384 and INDEX_LENGTH 32768 give
	/// 49152 bytes. Rows where either value or TABLE_ROWS is NULL are left out, and the first
	/// element of the result is always true.
	/// </summary>
	public override async Task<(bool Success, TableSizeInformation[] Sizes)>
		GetApproximateTableSizesAsync(QualifiedName[] tableNames = null)
	{
		var dbName = Name.Name;
		// GetTableFilterSql adds a condition on TABLE_NAME for the requested names; its text goes
		// straight into the WHERE clause before the table-type test.
		var filter = GetTableFilterSql(tableNames, "TABLE_NAME", null);
		var sql = 
			$"""
			 SELECT 
			     t.`TABLE_NAME`, 
			     t.`DATA_LENGTH` + t.`INDEX_LENGTH` AS b, 
			     t.`TABLE_ROWS` AS rowCount 
			 FROM `information_schema`.`TABLES` t 
			 WHERE t.`TABLE_SCHEMA` = '{Escape(dbName)}' {filter} AND t.`TABLE_TYPE` = 'BASE TABLE'
			 """;

		var result = new List<TableSizeInformation>();
		await using var reader = GetDbReader(sql, 0);

		while (await reader.ReadAsync())
		{
			// The name is parsed under the server's lower_case_table_names mode, so it compares
			// against model names the same way the server compares them.
			var qualifiedName = QualifiedName.ParsedCaseSensitivity(
				new QualifiedName(reader["TABLE_NAME"].ToString()), NameComparisonMode);
			if (!reader["b"].IsDbNull() && !reader["rowCount"].IsDbNull())
			{
				result.Add(new TableSizeInformation
				{
					Name = qualifiedName, Bytes = reader["b"].ToLong(), RecordCount = reader["rowCount"].ToLong()
				});
			}
		}

		return (true, result.ToArray());
	}

	public override Table NewTable(QualifiedName name)
	{
		return new MySqlTable(name, this);
	}

	/// <inheritdoc />
	public override string DropTableDdl(QualifiedName tableName)
	{
		return $"DROP TABLE {Expanded(tableName)};";
	}

	/// <summary>
	/// A null table name yields null, which interpolates to nothing and leaves the query
	/// unfiltered. Otherwise the condition is built with b as the column prefix, as in "ccu.".
	/// </summary>
	string QueryFilter(QualifiedName a, string b)
	{
		return a is null ? null : " AND " + a.SqlCondition(Engine, b);
	}

	/// <summary>
	/// Reads one table's columns with SHOW FULL COLUMNS. The type string, such as "decimal(10,2)
	/// unsigned", is lower-cased, its base name before "(" is parsed, and the full string then
	/// supplies unsigned, ENUM/SET values and precision.
	/// </summary>
	public override void FetchSingleTableColumns(Table table, bool includeViews)
	{
		var database = Expanded(Name.Name);
		var expTableName = Expanded(table.Name.Name);
		var command = $"SHOW FULL COLUMNS FROM {database}.{expTableName}";

		table.ClearColumns();

		using var reader = GetReader(command, 600);
		while (reader.Read())
		{
			string columnName = reader["Field"].ToString();
			var typeValue = reader["Type"];
			var columnCollation = reader["Collation"].ToNullableString();
			var nullable = reader["Null"].ToString();
			var aDefault = reader["Default"];
			var extraAttributes = reader["Extra"].ToNullableString();
			var comment = reader["Comment"].ToNullableString()?.Trim();

			var columnNameObject = new QualifiedName(columnName);
			var column = table.AddColumn(columnNameObject.Name);

			column.NotNull = nullable.EqualsSimple("NO");
			column.Incrementing = extraAttributes.ContainsSimple("auto_increment");
			column.Comment = comment;
			column.Collation = columnCollation;

			// The server may return the type as bytes or as a string; both become lower-case text,
			// and anything else becomes empty, which ParseTypeName then receives.
			string datatype = typeValue switch
			{
				byte[] bytes => Encoding.UTF8.GetString(bytes).ToLower(),
				string s => s.ToLower(),
				_ => string.Empty
			};

			// Keeps only the base name, so "decimal(10,2)" yields "decimal" and "int" stays "int".
			int comma = datatype.IndexOfSimple("(");
			string data = comma == -1 ? datatype : datatype.Substring(0, comma);
			column.ParseTypeName(data);

			// Detect unsigned
			if (datatype.ContainsSimple("unsigned"))
			{
				column.DataType.ColumnType = column.DataType.ColumnType switch
				{
					ColumnType.I1 => ColumnType.UI1,
					ColumnType.I2 => ColumnType.UI2,
					ColumnType.I3 => ColumnType.UI3,
					ColumnType.I4 => ColumnType.UI4,
					ColumnType.I8 => ColumnType.UI8,
					_ => column.DataType.ColumnType
				};
			}

			// CHAR and VARCHAR are recorded as their N forms, so character columns carry a Unicode
			// type in the model.
			column.DataType.ColumnType = column.DataType.ColumnType switch
			{
				ColumnType.CHAR => ColumnType.NCHAR,
				ColumnType.VARCHAR => ColumnType.NVARCHAR,
				_ => column.DataType.ColumnType
			};

			ParseEnumSetValues(column, datatype);

			// A text default that arrives without quotes is wrapped before parsing, so abc becomes
			// 'abc'; byte[] defaults are decoded but not quoted, and NULL leaves Default unset.
			string dvalue = aDefault switch
			{
				byte[] bytes => Encoding.UTF8.GetString(bytes),
				string s => column.DataType.ColumnType.IsText() && !s.StartsWith("'")
					? "'" + s + "'"
					: s,
				_ => null
			};
			if (dvalue is not null)
			{
				column.Default = Engine.ParseDefaultValue(dvalue, column.DataType.ColumnType);
			}

			// Sized types and DATETIME take precision and scale from the full type string:
			// "decimal(10,2)" gives (10,2), "datetime(6)" gives (6,-1) and a bare "datetime" gives
			// (-1,-1).
			if ((column.DataType.Format != DataTypeSizeFormat.Standalone && column.DataType.Format != default) || column.DataType.ColumnType is ColumnType.DATETIME)
			{
				// Parse Precision and Scale using the helper method based on column.DataType.ColumnType
				var (precision, scale) = ParseMySqlPrecisionAndScale(datatype);
				column.DataType.Precision = precision;
				column.DataType.Scale = scale;
			}
		}
	}

	/// <summary>
	/// Returns (-1,-1) for blank input or when the string does not hold exactly one "(". One
	/// argument sets only precision and two set both; int.TryParse writes 0 for a part it cannot
	/// read, so such a part yields 0 rather than -1.
	/// </summary>
	public static (int precision, int scale) ParseMySqlPrecisionAndScale(string dataTypeString)
	{
		if (string.IsNullOrWhiteSpace(dataTypeString))
		{
			return (-1, -1);
		}

		dataTypeString = dataTypeString.Trim();
		int precision = -1;
		int scale = -1;

		// Check for parentheses immediately indicating size/length/precision
		string[] openSplit = dataTypeString.Split('(');

		if (openSplit.Length == 2)
		{
			// Content inside the parentheses is the second element
			string content = openSplit[1];

			// Check for a comma separator
			string[] commaSplit = content.Split(',');

			// Two comma parts: "decimal(10,2)" splits into "10" and "2)", and trimming ")" gives
			// (10,2). int.TryParse accepts surrounding spaces, so "10, 2" gives the same result.
			if (commaSplit.Length == 2)
			{
				// Pattern: DATATYPE(P, S)

				// Parse Precision (P)
				int.TryParse(commaSplit[0], out precision);

				// Parse Scale (S) - Need to trim the final ')' before parsing
				string scaleString = commaSplit[1].Trim(')');
				int.TryParse(scaleString, out scale);
			}
			else if (commaSplit.Length == 1)
			{
				// Pattern: DATATYPE(L) or DATETIME(F) or BIT(N) etc.

				// Parse Length/Precision (L)
				string lengthPrecisionString = commaSplit[0].Trim(')').Trim().ToLower();

				// We treat the single parenthesized argument as the Precision/Length (P)
				int.TryParse(lengthPrecisionString, out precision);

				scale = -1;
			}
		}

		return (precision, scale);
	}

	#endregion

	#region Indexes

	/// <summary>
	/// MajorVersion 3 reads the tables one at a time with SHOW FULL COLUMNS; every other version
	/// uses a single information_schema query for all tables.
	/// </summary>
	public override void FetchAllTableColumnsAtOnce()
	{
		if (MajorVersion is 3)
		{
			FetchNestedEveryTableColumns();
			return;
		}

		FetchMassiveMegaQuery();
	}

	void FetchNestedEveryTableColumns()
	{
		foreach (var table in Tables)
		{
			FetchSingleTableColumns(table, Info.IncludeViews);
		}
	}

	/// <summary>
	/// Ordering by table and ordinal keeps each table's rows together and in column order, so a
	/// table is looked up and cleared only when the name changes. Rows whose table is not in the
	/// list are skipped.
	/// </summary>
	void FetchMassiveMegaQuery()
	{
		var sql =
			$"""
			SELECT c.`TABLE_NAME`, c.`COLUMN_NAME`, c.`COLUMN_DEFAULT`, c.`COLUMN_TYPE`, c.`IS_NULLABLE`, c.`EXTRA`, c.`DATA_TYPE`, c.`COLUMN_COMMENT`, c.`COLLATION_NAME`
			FROM `INFORMATION_SCHEMA`.`COLUMNS` AS c
			WHERE c.`TABLE_SCHEMA` = '{Escape(Name.Name)}'
			ORDER BY c.`TABLE_NAME`, c.`ORDINAL_POSITION`;
			""";

		using var reader = GetReader(sql, 600);
		Table table = null;
		while (reader.Read())
		{
			var tableName = (string)reader["TABLE_NAME"];
			if (table is null || table.Name.Name != tableName)
			{
				table = FindTable(new QualifiedName(tableName));
				if (table is null)
				{
					continue;
				}

				table.ClearColumns();
			}

			var column = table.AddColumn(new QualifiedName((string)reader["COLUMN_NAME"]).Name);
			column.NotNull = Util.Helper.StrEqI(Util.Helper.AsString(reader["IS_NULLABLE"]), "NO");
			column.Incrementing = reader["EXTRA"].ToString()?.Contains("auto_increment") ?? false;

			// DATA_TYPE holds only the base name, such as "int"; the unsigned flag and the
			// ENUM/SET list come from COLUMN_TYPE below.
			string datatype = reader["DATA_TYPE"] switch
			{
				byte[] bytes => Encoding.UTF8.GetString(bytes).ToLowerInvariant(),
				string s => s.ToLowerInvariant(),
				_ => null
			};

			var columnType = reader["COLUMN_TYPE"].ToString();
			// The modifier is appended to the bare name, so "int" with a COLUMN_TYPE of "int(10)
			// unsigned" reaches ParseTypeName as "int unsigned".
			if (columnType is not null && columnType.ContainsSimple(" unsigned"))
			{
				datatype += " unsigned";
			}

			column.ParseTypeName(datatype);

			column.DataType.ColumnType = column.DataType.ColumnType switch
			{
				ColumnType.CHAR => ColumnType.NCHAR,
				ColumnType.VARCHAR => ColumnType.NVARCHAR,
				_ => column.DataType.ColumnType
			};

			ParseEnumSetValues(column, columnType);

			// Unlike the single-table path, a text default is passed on exactly as
			// information_schema returns it, with no quotes added.
			string dvalue = reader["COLUMN_DEFAULT"] switch
			{
				byte[] bytes => Encoding.UTF8.GetString(bytes),
				string s => s,
				_ => null
			};
			if (dvalue is not null)
			{
				column.Default = Engine.ParseDefaultValue(dvalue, column.DataType.ColumnType);
			}

			if ((column.DataType.Format != DataTypeSizeFormat.Standalone && column.DataType.Format != default) || column.DataType.ColumnType is ColumnType.DATETIME)
			{
				var (precision, scale) = ParseMySqlPrecisionAndScale(columnType);
				column.DataType.Precision = precision;
				column.DataType.Scale = scale;
			}

			column.Collation = reader["COLLATION_NAME"].ToNullableString();

			var comment = reader["COLUMN_COMMENT"].ToString()?.Trim();
			if (comment?.Length > 0)
			{
				column.Comment = comment;
			}
		}
	}

	/// <summary>
	/// Refills IndexInfos with one entry per distinct index and table pair of this schema and
	/// returns a copy of it.
	/// </summary>
	public override TableIndexInfo[] FetchAllIndexes()
	{
		var mariadbTableIndexQuery = 
			$"""
			SELECT DISTINCT
			  `INDEX_NAME`,
			  `TABLE_NAME`
			FROM `INFORMATION_SCHEMA`.`STATISTICS`
			WHERE `TABLE_SCHEMA` = '{Escape(Name.Name)}';
			""";
		IndexInfos.Clear();
		using var reader = GetReader(mariadbTableIndexQuery, 0);
		while (reader.Read())
		{
			IndexInfos.Add(new TableIndexInfo
			{ IndexName = reader["INDEX_NAME"].ToString(), TableName = new QualifiedName(reader["TABLE_NAME"].ToString()) });
		}

		return IndexInfos.ToArray();
	}

	public override void FetchSingleTableIndexes(Table table)
	{
		table.ClearIndexes();
		var query = buildIndexQueryBase(table);

		table.ClearIndexes();
		using var reader = GetReader(query);
		while (reader.Read())
		{
			applyIndexInfo(table, reader);
		}
	}

	/// <summary>
	/// Rows carry one indexed column each. The table is looked up and its indexes are cleared
	/// whenever the table name differs from the previous row's.
	/// </summary>
	public override void FetchAllIndexesAtOnce()
	{
		var query = buildIndexQueryBase();
		using var reader = GetReader(query);
		string fetchedTableName = null;
		Table table = null;
		while (reader.Read())
		{
			var tableName = reader["TABLE_NAME"].ToString();

			if (tableName != fetchedTableName)
			{
				fetchedTableName = tableName;
				table = FindTable(tableName);
				table?.ClearIndexes();
			}

			// A table created after FetchTables is not in the model: its rows are skipped.
			if (table != null)
				applyIndexInfo(table, reader);
		}
	}

	/// <summary>
	/// Without a table the query covers the whole schema; with one, an escaped TABLE_NAME condition
	/// is appended.
	/// </summary>
	string buildIndexQueryBase(Table table = null)
	{
		var whereTable = table is not null ? $"AND s.`TABLE_NAME` = '{Escape(table.Name.Name)}'" : null;
		var query =
			$"""
			SELECT DISTINCT s.`INDEX_NAME`,
			    s.`NON_UNIQUE`,
			    s.`COLUMN_NAME`,
			    s.`COLLATION`,
			    s.`TABLE_NAME`
			FROM `information_schema`.`statistics` AS s
			WHERE s.`TABLE_SCHEMA` = '{Escape(Name.Name)}' {whereTable}
			""";
		return query;
	}

	/// <summary>
	/// A multi-column index arrives as one row per column, and the FindIndex-or-AddIndex lookup
	/// merges them into one index. NON_UNIQUE "0" makes the index unique, and COLLATION "A" is
	/// ascending while any other value, NULL included, is descending.
	/// </summary>
	static void applyIndexInfo(Table table, IDataReader reader)
	{
		var indexName = reader["INDEX_NAME"].ToString();
		var nonUnique = reader["NON_UNIQUE"].ToString();
		var columnName = reader["COLUMN_NAME"].ToString();
		var collation = reader["COLLATION"].ToString();
		var (isPrimary, finalIndexName) = IndexNameIsPrimary(table.Name, indexName);
		var index = table.FindIndex(finalIndexName) ?? table.AddIndex(finalIndexName);
		if (isPrimary)
		{
			index.Type = IndexType.Primary;
		}
		else if (nonUnique is "0")
		{
			index.Type = IndexType.Unique;
		}
		else
		{
			index.Type = IndexType.Standard;
		}

		// gets index direction i.e. Ascending and Descending
		var dir = collation == "A" ? Index.IndexDirection.Ascending : Index.IndexDirection.Descending;
		index.AddColumn(columnName, dir);
	}

	/// <summary>
	/// Returns an empty string when the table is unknown, and fetches its columns first if they are
	/// missing. Index columns not found on the table are left out; large-object columns get a
	/// prefix length of 10, giving `body`(10). An index named "primary" in any case is written as
	/// the PRIMARY keyword.
	/// </summary>
	public override string IndexSql(QualifiedName tableName, string indexName, IndexColumn[] indexColumns,
		IndexType type, IndexSubType subType)
	{
		var columns = string.Empty;
		var table = FindTable(tableName);
		if (table is null)
		{
			return string.Empty;
		}

		if (!table.ColumnsFetched)
		{
			FetchSingleTableColumns(table, false);
		}
		
		foreach (var columnName in indexColumns.Select(c=>c.Name))
		{
			var tableColumn = table.FindColumn(columnName);
			if (tableColumn is not null)
			{
				if (tableColumn.DataType.ColumnType.IsLargeObject())
					columns = columns + (columns.Length == 0 ? string.Empty : ",") + $"{Expanded(columnName)}({10})"; // Large objects need a size to be indexed in MySQL. So 10 I guess
				else
					columns = columns + (columns.Length == 0 ? string.Empty : ",") + Expanded(columnName);
			} 
		}
		
		var localIndexName = indexName.ToLower() == "primary" ? "PRIMARY" : Expanded(indexName);
		return type switch
		{
			IndexType.Primary => $"ALTER TABLE {Expanded(tableName)} ADD CONSTRAINT {localIndexName} PRIMARY KEY ({columns});"
			,
			_ => $"CREATE {(type == IndexType.Unique ? "UNIQUE" : string.Empty)} INDEX {localIndexName} ON {Expanded(tableName)}({columns});"
			,
		};
	}

	/// <inheritdoc />
	public override string DropIndexDdl(Index index)
	{
		// A primary key is removed with DROP PRIMARY KEY on its table rather than by name; all
		// other indexes use the base DDL.
		if (!index.IsPrimary)
		{
			return base.DropIndexDdl(index);
		}

		return $"ALTER TABLE {Expanded(index.TableName)} DROP PRIMARY KEY;";
	}

	/// <summary>
	/// Matches PRIMARY, PRIMARY INDEX or PRIMARY KEY in any case, and renames the index after its
	/// table, so PRIMARY on orders becomes Primary_orders. The index and constraint readers
	/// therefore land on the same primary key object.
	/// </summary>
	static (bool primary, string name) IndexNameIsPrimary(QualifiedName name, string serverReportedIndexName)
	{
		var dxName = serverReportedIndexName.ToUpperInvariant();
		var primary = dxName.EqualsSimple("PRIMARY") || dxName.EqualsSimple("PRIMARY INDEX") ||
			dxName.EqualsSimple("PRIMARY KEY");
		return primary
			? (true, $"{IndexType.Primary}_{name.Name}")
			: (false, serverReportedIndexName);
	}

	#endregion

	#region Constraints

	/// <summary>
	/// Clears only this table's constraints and reads with a filter on that table.
	/// </summary>
	public override void FetchSingleTableConstraints(Table table)
	{
		table.ClearConstraints();
		fetchTableConstraintsCore(table.Name);
	}

	public override void FetchAllConstraintsAtOnce()
	{
		foreach (var table in Tables)
		{
			table.ClearConstraints();
		}

		fetchTableConstraintsCore();
	}

	/// <summary>
	/// Does nothing when MajorVersion is 3 or lower. KEY_COLUMN_USAGE lists primary key, unique and
	/// foreign key columns; the LEFT JOIN fills the update and delete rules only for foreign keys.
	/// Any error is logged and swallowed, so the constraints read before it remain.
	/// </summary>
	void fetchTableConstraintsCore(QualifiedName ownerTableName = null)
	{
		if (MajorVersion <= 3)
		{
			return;
		}

		try
		{
			var query = $"""
			             SELECT DISTINCT
			             `ccu`.`TABLE_NAME`,
			             `ccu`.`CONSTRAINT_NAME` as `constraintName`,
			             `ccu`.`COLUMN_NAME`,
			             `ccu`.`ORDINAL_POSITION` as `ordinalPosition`,
			             `ccu`.`REFERENCED_TABLE_NAME` as `foreignTableName`,
			             `ccu`.`REFERENCED_COLUMN_NAME` as `foreignColumnName`,
			             `rc`.`UPDATE_RULE` as `updateRule`,
			             `rc`.`DELETE_RULE` as `deleteRule`
			             FROM `INFORMATION_SCHEMA`.`KEY_COLUMN_USAGE` AS `ccu`
			             LEFT JOIN `information_schema`.`REFERENTIAL_CONSTRAINTS` as `rc`
			                 on `rc`.`constraint_schema` = `ccu`.`constraint_schema`
			                     and `rc`.`constraint_name` = `ccu`.`constraint_name`
			             WHERE `ccu`.`TABLE_SCHEMA` = '{Escape(Name.Name)}'{QueryFilter(ownerTableName, "ccu.")}
			             ORDER BY `ccu`.`TABLE_NAME`, `ccu`.`CONSTRAINT_NAME`, `ccu`.`ORDINAL_POSITION`;
			             """;

			using var reader = GetReader(query);
			Table currentTable = null;
			Table foreignTable = null;
			while (reader.Read())
			{
				var tableName = reader["TABLE_NAME"].ToString();
				var constraintName = reader["constraintName"].ToString();
				var columnName = reader["COLUMN_NAME"].ToString();
				var ordinalPosition = reader["ordinalPosition"].ToInteger();
				var foreignTableName = reader["foreignTableName"].ToNullableString();
				var foreignColumnName = reader["foreignColumnName"].ToNullableString();
				var updateRuleString = reader["updateRule"].ToNullableString();
				var deleteRuleString = reader["deleteRule"].ToNullableString();

				// Ordinal 1 marks the first column of a constraint, so both tables are looked up
				// again there; following rows of the same constraint reuse them.
				if (ordinalPosition == 1 || currentTable is null)
				{
					// New constraint so get the associated tables if available
					currentTable = FindTable(tableName);
					foreignTable = FindTable(foreignTableName);
				}

				if (currentTable is null)
				{
					Logger.LogTrace($"FetchConstraints: Table to {constraintName} not found in {tableName}.");
					continue;
				}

				var (isPrimaryKey, finalConstraintName) = IndexNameIsPrimary(currentTable.Name, constraintName);

				// Primary key columns are added in ascending order to the same primary key that
				// IndexNameIsPrimary names for the index reader, so the two passes merge instead
				// of duplicating it.
				if (isPrimaryKey)
				{
					var pkIndex = currentTable.GetOrAddPrimaryKey(finalConstraintName);
					pkIndex.AddOrUpdateColumn(columnName, Index.IndexDirection.Ascending);
					continue;
				}

				// Only foreign keys whose referenced table is in the list are recorded; unique
				// constraints and references to tables outside the list are dropped here.
				if (foreignTable is not null)
				{
					var con = currentTable.AddOrUpdateForeignKey(constraintName, foreignTable.Name);
					con.AddFkColumn(columnName, foreignColumnName);
					con.UpdateAction = ToForeignKeyAction(updateRuleString);
					con.DeleteAction = ToForeignKeyAction(deleteRuleString);
					continue;
				}
			}
		}
		catch (Exception ex)
		{
			Util.Helper.DebugLog(ex, null, "FetchAllConstraintsAtOnce");
		}
	}

	/// <summary>
	/// Keeps only rows that reference another table, so only foreign keys are listed, one entry per
	/// constraint and table pair, and FkInfos is refilled with them.
	/// </summary>
	public override TableFkInfo[] FetchAllForeignKeys()
	{
		var query = $"""
		             SELECT DISTINCT `ccu`.`TABLE_NAME`,
		             `ccu`.`CONSTRAINT_NAME` as `constraintName`,
		             `ccu`.`REFERENCED_TABLE_NAME` as `foreignTableName`
		             FROM `INFORMATION_SCHEMA`.`KEY_COLUMN_USAGE` AS `ccu`
		             WHERE `ccu`.`TABLE_SCHEMA` = '{Escape(Name.Name)}' AND `ccu`.`REFERENCED_TABLE_NAME` IS NOT NULL;
		             """;

		FkInfos.Clear();
		using var reader = GetReader(query, 600);
		while (reader.Read())
		{
			var tableName = reader["TABLE_NAME"].ToString();
			var foreignTableName = reader["foreignTableName"].ToString();
			var constraintName = reader["constraintName"].ToString();
			FkInfos.Add(new TableFkInfo
			{
				ConstraintName = new QualifiedName(constraintName, NameComparisonMode),
				TableName = new QualifiedName(tableName),
				ForeignTableName = new QualifiedName(foreignTableName),
			});
		}

		return FkInfos.ToArray();
	}

	/// <inheritdoc />
	public override string TableCommentSql(QualifiedName tableName, string comment)
	{
		// The limit is 60 only when major ≤ 5, minor ≤ 5 and build ≤ 3, so 5.5.3 gets 60 while
		// 5.5.4 and 5.1.10 get 2048. The comment is cut to that length before it is escaped.
		var commentMaxLength = ParentServer.MajorVersion <= 5 && ParentServer.MinorVersion <= 5 && ParentServer.BuildVersion <= 3 ? 60 : 2048;
		return $"ALTER TABLE {Expanded(tableName)} COMMENT = '{Escape(Util.Helper.StrLeft(comment, commentMaxLength))}'";
	}

	/// <inheritdoc />
	/// <summary>
	/// MySQL/MariaDB: Handle DATETIME values with zero dates (0000-00-00 00:00:00).
	/// MySqlConnector returns MySqlDateTime for zero dates; convert to null.
	/// </summary>
	public override object GetValueSource(
		System.Data.IDataReader reader,
		int fieldIndex,
		ColumnType columnType,
		int? precision = null)
	{
		// Values other than MySqlDateTime are returned as they are; columnType and precision are
		// not used here.
		var rawValue = reader.GetValue(fieldIndex);

		if (rawValue is MySqlConnector.MySqlDateTime mysqlDateTime)
		{
			return mysqlDateTime.IsValidDateTime ? mysqlDateTime.GetDateTime() : null;
		}

		return rawValue;
	}

	public override Meta.Writer.IBulkLoader NewBulkLoader(Meta.Writer.BulkLoaderSettings settings)
	{
		return new MySqlBulkLoader(this, settings);
	}

	public static DateTime DateTimeZeroConst => ZeroDateTime;

	#endregion

	public override string BasicDescription
	{
		get
		{
			// Gives "server.database" when a server is set, otherwise just the database name.
			return !string.IsNullOrWhiteSpace(Info.Server) ? $"{Info.Server}.{Name.Name}" : Name.Name;
		}
	}

	public override IdentifierComparisonMode NameComparisonMode => GetNameComparisonMode();

	/// <inheritdoc />
	public override async Task ReadMetadataAsync(Action<MetadataFetchStatus> callback, CancellationToken token)
	{
		// The token reaches only Task.Run, so cancelling stops the fetch only before it starts.
		// MetadataFetched stays false when any stage throws.
		await Task.Run(() =>
		{
			if (Name.IsEmpty())
			{
				throw new Exception("Database name cannot be empty, please set the Database");
			}

			MetadataFetched = false;
			callback?.Invoke(new MetadataFetchStatus(this, MetadataFetchStage.Table));
			// The table list must exist first: the later stages look up tables by name to attach
			// columns, indexes, keys and triggers.
			FetchTables(Info.IncludeViews);
			callback?.Invoke(new MetadataFetchStatus(this, MetadataFetchStage.Column));
			FetchAllTableColumnsAtOnce();
			callback?.Invoke(new MetadataFetchStatus(this, MetadataFetchStage.Index));
			FetchAllIndexesAtOnce();
			callback?.Invoke(new MetadataFetchStatus(this, MetadataFetchStage.Constraint));
			FetchAllConstraintsAtOnce();
			FetchViews();
			FetchViewDefinitions();
			callback?.Invoke(new MetadataFetchStatus(this, MetadataFetchStage.Trigger));
			FetchTriggerDefinitions();
			callback?.Invoke(new MetadataFetchStatus(this, MetadataFetchStage.Procedure));
			FetchStoredRoutines();
			callback?.Invoke(new MetadataFetchStatus(this, true));
			MetadataFetched = true;
		}, token);
	}

	/// <summary>
	/// Takes column 1 of SHOW CREATE VIEW and appends ";". A view whose definition cannot be read
	/// is logged and keeps its previous Definition.
	/// </summary>
	void FetchViewDefinitions()
	{
		foreach (var view in Views)
		{
			var sql = $"SHOW CREATE VIEW {Expanded(view.Name)};";
			try
			{
				using var reader = GetReader(sql);
				reader.Read();
				// Column 0 = View, Column 1 = Create View
				var definition = reader[1].ToString();
				view.Definition = definition + ";";
			}
			catch (Exception ex)
			{
				Util.Helper.DebugLog(ex, null, "FetchViewDefinitions");
			}
		}
	}

	/// <summary>
	/// Servers below version 5 get no routines. Each routine is rebuilt as a CREATE OR REPLACE
	/// script between "DELIMITER //" and "DELIMITER ;", so a client that splits statements on ";"
	/// keeps the body in one piece.
	/// </summary>
	void FetchStoredRoutines()
	{
		ClearProcedures();
		ClearFunctions();

		if (!VersionAtLeast("5"))
		{
			return;
		}

		// Fetch full routine details from information_schema.ROUTINES and information_schema.PARAMETERS
		var funcSql = $"""
		               SELECT `rt`.`ROUTINE_NAME`, `rt`.`ROUTINE_TYPE`, `rt`.`DTD_IDENTIFIER`,
		                      `rt`.`ROUTINE_DEFINITION`,
		                      coalesce((SELECT GROUP_CONCAT(CONCAT_WS(' ', `pm`.`PARAMETER_MODE`, `pm`.`PARAMETER_NAME`, `pm`.`DTD_IDENTIFIER`) ORDER BY `pm`.`ORDINAL_POSITION` SEPARATOR ', ') FROM `information_schema`.`PARAMETERS` `pm` WHERE `pm`.`SPECIFIC_SCHEMA` =  `rt`.`ROUTINE_SCHEMA` AND `pm`.SPECIFIC_NAME = `rt`.ROUTINE_NAME AND `pm`.ORDINAL_POSITION > 0), '') as parameters
		               FROM `information_schema`.`ROUTINES` `rt`
		               WHERE `rt`.`ROUTINE_SCHEMA` = '{Escape(Name.Name)}'
		               """;

		IDataReader reader;
		// If information_schema cannot be queried, routines are read from the mysql.proc table
		// instead.
		try
		{
			reader = GetReader(funcSql);
		}
		catch (Exception ex)
		{
			Util.Helper.DebugLog(ex, null, "FetchStoredRoutines mysql");
			// Fallback approach
			FetchRoutinesFromProcTable();
			return;
		}

		using (reader)
		{
			while (reader.Read())
			{
				var funcName = Util.Helper.AsString(reader["ROUTINE_NAME"]);
				var funcType = Util.Helper.AsString(reader["ROUTINE_TYPE"]);

				bool isProcedure = funcType == "PROCEDURE";

				var sb = new StringBuilder("DELIMITER //");
				sb.Append(Environment.NewLine);
				sb.Append("CREATE ");
				sb.Append(isProcedure ? "OR REPLACE PROCEDURE " : "OR REPLACE FUNCTION ");
				sb.Append($"`{funcName}`");
				sb.Append('(');
				sb.Append(reader["parameters"].ToNullableString());
				sb.AppendLine(")");
				if (!isProcedure)
				{
					sb.AppendLine($"RETURNS {Util.Helper.AsString(reader["DTD_IDENTIFIER"])}");
				}

				var body = Util.Helper.AsString(VersionAtLeast("5.0.0") ? reader["ROUTINE_DEFINITION"] : reader["BODY"]);
				sb.Append($"{body}{Environment.NewLine}");
				sb.AppendLine("//");
				sb.Append("DELIMITER ;");
				var definition = sb.ToString();

				if (funcType == "FUNCTION")
				{
					var function = AddFunction(new QualifiedName(funcName));
					function.Type = FunctionType.Scalar;
					function.Definition = definition;
				}
				else if (funcType == "PROCEDURE")
				{
					AddProcedure(new QualifiedName(funcName)).Definition = definition;
				}
			}
		}
	}

	/// <summary>
	/// Builds the same delimited script as FetchStoredRoutines from mysql.proc, but with an empty
	/// parameter list, taking the return type from `returns` and the body from `body`.
	/// </summary>
	void FetchRoutinesFromProcTable()
	{
		ClearProcedures();
		ClearFunctions();

		using var reader = GetReader($"SELECT `name`, `type`, `returns`, `body` FROM `mysql`.`proc` WHERE `db` = '{Escape(Name.Name)}'");
		while (reader.Read())
		{
			var name = Util.Helper.AsString(reader["name"]);
			var type = Util.Helper.AsString(reader["type"]);
			bool isProcedure = type == "PROCEDURE";

			var sb = new StringBuilder("DELIMITER //");
			sb.Append(Environment.NewLine);
			sb.Append("CREATE ");
			sb.Append(isProcedure ? "OR REPLACE PROCEDURE " : "OR REPLACE FUNCTION ");
			sb.Append($"`{name}`");
			sb.Append('(');
			sb.AppendLine(")");
			if (!isProcedure)
			{
				sb.AppendLine($"RETURNS {Util.Helper.AsString(reader["returns"])}");
			}

			var body = Util.Helper.AsString(reader["body"]);
			sb.Append($"{body}{Environment.NewLine}");
			sb.AppendLine("//");
			sb.Append("DELIMITER ;");
			var definition = sb.ToString();

			if (type == "PROCEDURE")
			{
				AddProcedure(new QualifiedName(name)).Definition = definition;
			}
			else if (type == "FUNCTION")
			{
				var function = AddFunction(new QualifiedName(name));

				function.Type = FunctionType.Scalar;
				function.Definition = definition;
			}
		}
	}

	/// <summary>
	/// Reads the triggers of the connection's current schema and writes each as a delimited CREATE
	/// TRIGGER on schema.name. The owning table is resolved by name, so the table list must already
	/// be loaded.
	/// </summary>
	void FetchTriggerDefinitions()
	{
		ClearTriggers();

		if (!VersionAtLeast("5"))
		{
			return;
		}

		var sql = "SELECT `TRIGGER_NAME`, `EVENT_MANIPULATION`, `EVENT_OBJECT_TABLE`, `ACTION_TIMING`, `ACTION_STATEMENT`, `EVENT_OBJECT_SCHEMA`, `DEFINER` FROM `INFORMATION_SCHEMA`.`TRIGGERS` WHERE `TRIGGER_SCHEMA` = DATABASE();";

		using var reader = GetReader(sql);

		while (reader.Read())
		{
			var triggerName = Util.Helper.AsString(reader["TRIGGER_NAME"]);
			var trigger = AddTrigger(new QualifiedName(triggerName), DateTimeZeroConst, DateTimeZeroConst);

			var sb = new StringBuilder("DELIMITER //");
			sb.Append(Environment.NewLine);

			sb.Append($"CREATE TRIGGER {Util.Helper.AsString(reader["EVENT_OBJECT_SCHEMA"])}.{triggerName} {Util.Helper.AsString(reader["ACTION_TIMING"])} {Util.Helper.AsString(reader["EVENT_MANIPULATION"])} ON {Util.Helper.AsString(reader["EVENT_OBJECT_TABLE"])} FOR EACH ROW {Util.Helper.AsString(reader["ACTION_STATEMENT"])};{Environment.NewLine}");
			sb.AppendLine("//");
			sb.Append("DELIMITER ;");
			trigger.Definition = sb.ToString();
			trigger.Body = Util.Helper.AsString(reader["ACTION_STATEMENT"]);
			trigger.EnableAction(Util.Helper.AsString(reader["EVENT_MANIPULATION"]));
			ParseTriggerActionList(Util.Helper.AsString(reader["ACTION_TIMING"]), trigger);
			trigger.User = Util.Helper.AsString(reader["EVENT_OBJECT_SCHEMA"]);
			var table = FindTable(Util.Helper.AsString(reader["EVENT_OBJECT_TABLE"]));
			trigger.TableName = table.Name;
		}
	}

	/// <summary>
	/// Splits the value on commas and enables each part as an action on the trigger; a value with
	/// no comma enables one action.
	/// </summary>
	static void ParseTriggerActionList(string evtMnp, Trigger trigger)
	{
		foreach (var i in evtMnp.Split(new[] { "," }, StringSplitOptions.None))
		{
			trigger.EnableAction(i);
		}
	}

	/// <summary>
	/// Servers below version 5 get no views. Names come from the connection's current schema
	/// through DATABASE(), not from Name.
	/// </summary>
	void FetchViews()
	{
		ClearViews();

		if (!VersionAtLeast("5"))
		{
			return;
		}

		var sql = "SELECT `TABLE_NAME` FROM `INFORMATION_SCHEMA`.`VIEWS` WHERE `TABLE_SCHEMA` = DATABASE();";

		using var reader = GetReader(sql);

		while (reader.Read())
		{
			string viewName = (string)reader[0];
			AddView(new QualifiedName(viewName));
		}
	}

	public override System.Data.Common.DbDataAdapter GetAdapter(string sql)
	{
		return new MySqlConnector.MySqlDataAdapter(sql, NativeConnection);
	}

	/// <summary>
	/// Bulk loading is chosen only when local_infile is on and no column is a large object; an
	/// unknown local_infile setting counts as off. Everything else gets MultiRowValues.
	/// </summary>
	public override LoadMode OptimalLoadMode(IEnumerable<ColumnDataType> dataTypes)
	{
		return !LocalInfile.GetValueOrDefault() || !dataTypes.All(dt => !dt.ColumnType.IsLargeObject())
			? LoadMode.MultiRowValues
			: LoadMode.Bulk;
	}

	/// <summary>
	/// Generate ENUM() and SET(...) list literal values.
	/// Parse the value from the FK that trails a value type name
	/// e.g. `ENUM('Apple','Banana','Cherry')`
	/// e.g. `SET('Apple','Banana','Cherry')`
	/// </summary>
	static void ParseEnumSetValues(TableColumn column, string dataType)
	{
		// Only ENUM and SET columns get a new value list; every other column keeps the Values it
		// had.
		var dt = column.DataType;
		dt.Values = column.DataType.ColumnType switch
		{
			ColumnType.ENUM => ParseEnumOrSetValues("ENUM", dataType),
			ColumnType.SET_mysql => ParseEnumOrSetValues("SET", dataType),
			_ => column.DataType.Values,
		};
	}

	/// <summary>
	/// Skips as many characters as typeName has and trims the trailing ")", so "enum('a','b')"
	/// becomes "('a','b'"; the parser ignores the leading "(" because it lies outside quotes. Case
	/// does not matter, since only the length is used.
	/// </summary>
	static string[] ParseEnumOrSetValues(string typeName, string str)
	{
		// The `str` parameter is the entire data type of an ENUM ('Apple','Banana','Kiwi') or a SET ('Chocolate','Coal','Cabbage'),
		var results = str.AsSpan(typeName.Length).TrimEnd(')');
		return ParseLiteralList(results.ToString());
	}

	/// <summary>
	/// Parses a comma-separated list of single-quoted literal values, correctly
	/// handling escaped single quotes ('') within the strings.
	/// </summary>
	/// <param name="line">e.g. `literal1, 'literal2', 'literal3''', 'final_literal'`</param>
	/// <returns>An string array of parsed literals.</returns>
	public static string[] ParseLiteralList(string line)
	{
		List<string> literals = new();

		string current_literal = "";
		bool inQuote = false;
		bool last_quote_closed = false;

		literals.Clear();
		current_literal = string.Empty;
		inQuote = false;
		last_quote_closed = false;

		if (string.IsNullOrEmpty(line))
		{
			return Array.Empty<string>();
		}

		// Iterate through the string character by character.
		for (var i = 0; i < line.Length; i++)
		{
			var wasAdded = false;
			var lookAhead = i > 0 ? line[i - 1] : '\0';
			var ch = line[i];
			var next = i < line.Length - 1
				? line[i + 1]
				: '\0';

			if (ch == '\'')
			{
				// Handle quotes

				if (!inQuote)
				{
					// 1. Opening quote: Start of a literal
					inQuote = true;
				}
				else if (current_literal.Length > 0 && lookAhead == '\'')
				{
					// 2. Escaped quote: '' inside a literal
					// We skip the next quote character and treat this as a single literal quote.
					if (last_quote_closed)
					{
						last_quote_closed = false; // `''''`
						current_literal = current_literal[..^1] + ch;
					}
					else
					{
						inQuote = false; // `''''''`
					}
				}
				else
				{
					// 3. Closing quote: End of the literal
					if (next == 0 || next == ',')
					{
						inQuote = false;
						last_quote_closed = false;
						if (next == 0)
						{
							wasAdded = true;
							literals.Add(current_literal.Trim());
						}
					}
					else
					{
						last_quote_closed = ch == '\'';
						current_literal += ch;
					}
				}
			}
			else if (ch == ',' && !inQuote)
			{
				// 5. Separator: Found a comma outside of any quote
				literals.Add(current_literal.Trim());
				current_literal = string.Empty;
			}
			else if (i == line.Length - 1)
			{
				// End of the line data
				wasAdded = true;
				literals.Add((current_literal + ch).Trim());
			}
			else if (inQuote && !last_quote_closed)
			{
				last_quote_closed = ch == '\'';
				// 4. Character inside a quote: Part of the literal body
				current_literal += ch;
			}
			else if (inQuote)
			{
				// 4. Character inside a quote: Part of the literal body
				current_literal += ch;
			}

			if (!wasAdded && i == line.Length - 1)
			{
				literals.Add(current_literal.Trim());
			}
		}

		return literals.ToArray();
	}

	/// <summary>
	/// Spatial values are read as WKT through ST_AsText around the base expression; every other
	/// type uses the base expression unchanged.
	/// </summary>
	public override string SqlExpressionColumnStringContent(string columnName, ColumnDataType columnDataType, bool targetNotNull, bool collate = false)
	{
		var content = base.SqlExpressionColumnStringContent(columnName, columnDataType, targetNotNull, collate);
		return columnDataType.ColumnType switch
		{
			ColumnType.Unknown => content,

			// We save GEOGRAPHY and GEOMETRY values in WKT format.
			ColumnType.GEOGRAPHY => $"ST_AsText({content})",
			ColumnType.GEOMETRY => $"ST_AsText({content})",
			_ => content
		};
	}

	/// <summary>
	/// Keeps the text before the first "-" up to the first character that is not a digit or dot, so
	/// "11.1.6-MariaDB-log" stores 11.1.6, minor 1 and build 6. A MariaDB version behind the 5.5.5-
	/// prefix of its handshake is read past that prefix. Missing parts leave the earlier minor or build
	/// values in place.
	/// </summary>
	void QueryServerVersion()
	{
		var version = this.NativeConnection.ServerVersion; // 11.1.6-MariaDB-log, 5.5.5-10.11.6-MariaDB
		if (version.StartsWith("5.5.5-") && version.Contains("MariaDB"))
			version = version[6..];
		version = version.Split('-')[0];
		var numParts = 0;
		for (; numParts < version.Length; numParts++)
		{
			var ch = version[numParts];
			if (ch != '.' && (ch < '0' || ch > '9'))
			{
				break;
			}
		}

		ParentServer.Version = version[..numParts];
		var serverVersionSplit = ParentServer.Version.Split('.');
		if (serverVersionSplit.Length >= 2)
		{
			ParentServer.MinorVersion = Convert.ToInt32(serverVersionSplit[1]);
		}

		if (serverVersionSplit.Length >= 3)
		{
			ParentServer.BuildVersion = Convert.ToInt32(serverVersionSplit[2]);
		}
	}

	/// <summary>
	/// Reads the session's max_allowed_packet into MaxPacketSize.
	/// </summary>
	void QueryMaxPacketSize()
	{
		var sqlPacketSize = "SELECT variable_name AS `name`, variable_value `value` FROM information_schema.SESSION_VARIABLES WHERE UPPER(variable_name) = 'MAX_ALLOWED_PACKET'";
		using var dataReader = GetReader(sqlPacketSize);
		dataReader.Read();
		MaxPacketSize = dataReader["value"].ToInteger();
	}

	/// <summary>
	/// LocalInfile becomes true only when the session value equals "on" ignoring case;
	/// OptimalLoadMode depends on it.
	/// </summary>
	void QueryLocalInfile()
	{
		var sqlLInfile = "SELECT variable_name AS `name`, variable_value `value` FROM information_schema.SESSION_VARIABLES WHERE UPPER(variable_name) = 'LOCAL_INFILE'";
		using var dataReader = GetReader(sqlLInfile);
		dataReader.Read();
		LocalInfile = Util.Helper.StrEqI(dataReader["value"].ToString(), "on");
	}

	void QueryLowerCaseTableNames()
	{
		var sql = "SELECT variable_name AS `name`, variable_value `value` FROM information_schema.SESSION_VARIABLES WHERE UPPER(variable_name) = 'LOWER_CASE_TABLE_NAMES'";
		using var dataReader = GetReader(sql);
		dataReader.Read();
		// The server setting maps 0 to case-sensitive and 1 to case-insensitive names; any other
		// value becomes LowercasedInsensitive.
		var icMode = Convert.ToInt32(dataReader["value"]) switch
		{
			0 => IdentifierComparisonMode.AlwaysSensitive,
			1 => IdentifierComparisonMode.AlwaysInsensitive,
			_ => IdentifierComparisonMode.LowercasedInsensitive
		};
		SetNameComparisonMode(icMode);
	}

	void QueryDetailedVersionInfo()
	{
		try
		{
			var sql = $"SELECT VERSION(), @@VERSION;";
			ParentServer.NativeVersion = string.Empty;
			using (var dataReader = GetReader(sql))
			{
				while (dataReader.Read())
				{
					ParentServer.NativeVersion += $"{dataReader[0]} - {dataReader[1]} ";
				}
			}
		}
		catch
		{
			try
			{
				ParentServer.NativeVersion = "MySQL " + NativeConnection.ServerVersion;
			}
			catch (Exception ex)
			{
				Util.Helper.DebugLog(ex, null, "FetchStoredRoutines mysql");
			}
		}
	}

	/// <summary>
	/// Creates a 'user'@'host' account from info.Username and info.Server with info.Password and
	/// grants it usage on the new database and on the server. Any failure is logged and swallowed,
	/// so the database remains created either way.
	/// </summary>
	async Task setupDatabaseUsers(ConnInfo info, MySqlConnector.MySqlConnection conn, string dbName)
	{
		try
		{
			var user = $"'{Escape(info.Username)}'@'{Escape(info.Server)}'";

			// Create the new login
			await new MySqlConnector.MySqlCommand($"CREATE USER {user} IDENTIFIED BY '{Escape(info.Password)}'", conn).ExecuteNonQueryAsync();

			await new MySqlConnector.MySqlCommand("GRANT USAGE ON " + dbName + ".* TO " + user, conn).ExecuteNonQueryAsync();

			await new MySqlConnector.MySqlCommand("GRANT USAGE ON *.* TO " + user, conn).ExecuteNonQueryAsync();

			await new MySqlConnector.MySqlCommand("FLUSH PRIVILEGES;", conn).ExecuteNonQueryAsync();
		}
		catch (Exception ex)
		{
			Util.Helper.DebugLog(ex, null, "CreateDatabaseAsync");
		}
	}

	/// <summary>
	/// Maps information_schema rule text to the model's actions. The switch has no default arm, so
	/// any other string, null included, raises SwitchExpressionException; the constraint reader
	/// calls it only for rows with a referenced table, whose rules come from
	/// REFERENTIAL_CONSTRAINTS.
	/// </summary>
	internal static Meta.Model.ForeignKeyAction ToForeignKeyAction(string fkString)
    {
        return fkString switch
        {
            "CASCADE" => Meta.Model.ForeignKeyAction.Cascade,
            "SET NULL" => Meta.Model.ForeignKeyAction.SetNull,
            "SET DEFAULT" => Meta.Model.ForeignKeyAction.SetDefault,
            "RESTRICT" => Meta.Model.ForeignKeyAction.Restrict,
            "NO ACTION" => Meta.Model.ForeignKeyAction.NoAction,
        };
    }
}
