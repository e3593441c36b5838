/*
 * Connects a Vertica database to the generic metadata model. Creator registers the factories,
 * Connect opens the shared server connection and records the version numbers, and the Fetch
 * methods then fill the base Database's collections. Schemas, tables, columns and foreign keys
 * come from catalog queries, and the primary key comes from generated DDL text. The all-at-once
 * fetches depend on ordered result sets and attach rows only to tables already loaded, so
 * FetchTables has to run before them. The other members build commands, parameters, DDL strings
 * and bulk loaders that all use the one NativeConnection.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Threading.Tasks;
using Meta;
using Meta.Extensions;
using Meta.Interfaces;
using Meta.Model;
using Util;
using Util.Extensions;
using Vertica.Data.VerticaClient;

namespace MetaAdapter.Dbs.Vertica
{
	/// <summary>
	/// Represents a Vertica database.
	/// </summary>
	public partial class VerticaDatabase : Meta.Database
	{
		/// <summary>
		/// Initializes a new instance of the VerticaDatabase class.
		/// </summary>
		/// <param name="parentServer">The parent server.</param>
		/// <param name="name">The name.</param>
		public VerticaDatabase(Meta.Server parentServer, string name)
			: base(parentServer, name)
		{
		}

		/// <summary>
		/// Initializes a new instance of the VerticaDatabase class.
		/// </summary>
		/// <param name="info">Information about the <see cref="VerticaDatabase" />.</param>
		public VerticaDatabase(ConnInfo info)
			: this(new VerticaServer(info), info.Database)
		{
			// Keeps the connection info on this instance after the chained constructor has built a
			// VerticaServer from the same info.
			Info = info;
		}

		/// <summary>
		/// Registers this instance.
		/// </summary>
		public static void Creator()
		{
			// Registers factories keyed by EngineType.Vertica, so the generic layer can build this
			// database from a ConnInfo and VerticaColumn objects for its columns; it must run
			// before either is requested for Vertica.
			Meta.Interfaces.IDatabase.creators[EngineType.Vertica] = (info) => new VerticaDatabase(info);
			Meta.Model.TableColumn.Creator[EngineType.Vertica] = (engine, name) => new VerticaColumn(name, engine);
		}

		/// <inheritdoc />
		public override bool CanReadAllMetadataAtOnce
		{
			get { return true; }
		}

		/// <inheritdoc />
		public override ApproximateTableSizesMode ApproximateTableSizesCapability
		{
			get { return ApproximateTableSizesMode.AllTables; }
		}

		/// <inheritdoc />
		public override string DefaultSchema
		{
			get { return "public"; }
		}

		/// <summary>
		/// Gets the native connection.
		/// </summary>
		/// <remarks>
		/// It is not recommended to use <see cref="NativeConnection" /> directly to interact with database, 
		/// in particular to use Execute methods of <see cref="System.Data.Common.DbConnection" />. 
		/// Always use <see cref="Database" /> methods instead, where 
		/// possible, or <see cref="Connection" />.DbConnection otherwise.  For example, the <see cref="Database" /> 
		/// has the ablity to translate from Sql and provides a more consistent syntax.
		/// </remarks>
		public VerticaConnection NativeConnection
		{
			// Casts the shared server connection, so every command here runs on that same
			// connection; the cast throws InvalidCastException if the connection is not a
			// VerticaConnection.
			get { return (VerticaConnection)ParentServer.Connection.DbConnection; }
		}

		/// <inheritdoc />
		public override void Connect()
		{
			// The database is selected on the connection before it opens, so the connection opens
			// against it.
			ParentServer.Connection.UseDatabase(Name.Name);
			OpenConnection(ParentServer.Connection.DbConnection);

			ParentServer.Version = NativeConnection.ServerVersion;
			// Splits the server version on dots; for "9.2.1" MinorVersion becomes 2 and
			// BuildVersion 1, and parts that are missing leave those properties unchanged.
			string[] versionInfo = ParentServer.Version.Split('.');

			if (versionInfo.Length >= 2)
				ParentServer.MinorVersion = Convert.ToInt32(versionInfo[1]);

			if (versionInfo.Length >= 3)
				ParentServer.BuildVersion = Convert.ToInt32(versionInfo[2]);
		}

		private void OpenConnection(DbConnection conn)
		{
			ParentServer.Connection.DbConnection.Open();
		}

		/// <inheritdoc />
		public override Meta.Writer.IBulkLoader NewBulkLoader(Meta.Writer.BulkLoaderSettings settings)
		{
			return new VerticaBulkLoader(this, settings);
		}

		/// <inheritdoc />
		public override int ExecuteSql(string sqlCommand, int timeout = 30)
		{
			VerticaCommand cmd = new VerticaCommand(sqlCommand) { Connection = NativeConnection, CommandTimeout = timeout };
			// Returns the affected-row count from ExecuteNonQuery, with the timeout given in
			// seconds.
			return cmd.ExecuteNonQuery();
		}

		/// <inheritdoc />
		public override void FetchSchemas()
		{
			// The list is emptied first so that repeated fetches don't add duplicates; the reader
			// is disposed in finally even when reading throws.
			ClearSchemas();
			IDataReader reader = GetReader(GetSchemasSql, 30);
			try
			{
				while (reader.Read())
				{
					AddSchema(reader["SchemaName"].ToString());
				}
			}
			finally
			{
				reader?.Dispose();
			}
		}

		/// <inheritdoc />
		public override void FetchTables(bool includeViews)
		{
			// The columns-at-once and constraints-at-once fetches match their rows only against
			// the tables added here.
			ClearTables();
			IDataReader reader = GetReader(GetAllTablesSql, 30);
			try
			{
				while (reader.Read())
				{
					AddTable(new QualifiedName(reader["SchemaName"].ToString(), reader["TableName"].ToString()));
				}
			}
			finally
			{
				reader?.Dispose();
			}
		}

		/// <inheritdoc />
		public override void FetchSingleTableColumns(Table table, bool includeViews)
		{
			// Appends this table's schema/table filter and a closing ") c ORDER BY position", so
			// columns are added in their table order.
			string sql = $"{GetTableColumnsSql + table.Name.SqlCondition(Engine, "SchemaName", "TableName")}) c ORDER BY position;";
			table.ClearColumns();
			IDataReader reader = GetReader(sql, 30);
			try
			{
				while (reader.Read())
				{
					TableColumn column = table.AddColumn(reader["ColumnName"].ToString());
					MapColumn(reader, table, column);
				}
			}
			finally
			{
				reader?.Dispose();
			}
		}

		/// <inheritdoc />
		public override void FetchAllTableColumnsAtOnce()
		{
			// Joins every column row with the table-list query and orders by schema, table and
			// position, so each table's columns arrive together and in order.
			const string sql = $@"{GetAllTablesColumnsSql} c
JOIN (
{GetAllTablesSql}
) t on t.SchemaName = c.SchemaName and t.TableName = c.TableName
ORDER BY c.SchemaName, c.TableName, c.position;";

			// The columns of every known table are cleared first because the loop below only adds.
			foreach (Table t in Tables)
				t.ClearColumns();

			IDataReader reader = GetReader(sql, 30);
			try
			{
				while (reader.Read())
				{
					var name = new QualifiedName((string)reader["SchemaName"], (string)reader["TableName"]);
					Table table = FindTable(name);
					// Rows for tables that are not in Tables are skipped; no new tables are
					// created here.
					if (table != null)
					{
						TableColumn column = table.AddColumn(reader["ColumnName"].ToString());
						MapColumn(reader, table, column);
					}
				}
			}
			finally
			{
				reader?.Dispose();
			}
		}

		private void MapColumn(IDataReader reader, Table table, TableColumn column)
		{
			column.NotNull = !Convert.ToBoolean(reader["IsNullable"]);

			ColumnDataType type = column.DataType;
			// Drops any size suffix before parsing, so "varchar(80)" is parsed as "varchar"; the
			// size comes from the precision columns below.
			string rs = ((string)reader["DataType"]).Split('(')[0];
			column.ParseTypeName(rs);

			object typePrecision = reader["TypePrecision"];
			object numPrecision = reader["NumericPrecision"];
			object numScale = reader["NumericScale"];
			// TypePrecision is used for non-numeric types. Numbers, and rows whose TypePrecision
			// is null, fall back to NumericPrecision. If both are null, the precision stays as
			// parsed.
			if (!(typePrecision is DBNull) && !column.DataType.ColumnType.IsNumber())
				type.Precision = Convert.ToInt32(typePrecision);
			else if (!(numPrecision is DBNull))
				type.Precision = Convert.ToInt32(numPrecision);

			if (type.Precision != -1)
			{
				// National character types have their precision halved, so an NVARCHAR reported as
				// 200 is stored as 100; a precision of -1 is skipped here and is handled by the
				// MAX mapping below.
				if (type.ColumnType == ColumnType.NCHAR || type.ColumnType == ColumnType.NVARCHAR)
					type.Precision /= 2;
			}
			
			if (!(numScale is DBNull))
				type.Scale = Convert.ToInt32(numScale);
			column.Incrementing = Convert.ToBoolean(reader["IsIdentity"]);

			// A variable-length type whose precision is still -1 is treated as unbounded and
			// becomes the matching MAX type, for example VARCHAR with -1 becomes VARCHARMAX_mssql.
			if (type.ColumnType == ColumnType.VARCHAR && type.Precision == -1)
				type.ColumnType = ColumnType.VARCHARMAX_mssql;
			else if (type.ColumnType == ColumnType.NVARCHAR && type.Precision == -1)
				type.ColumnType = ColumnType.NVARCHARMAX_mssql;
			else if (type.ColumnType == ColumnType.VARBINARY && type.Precision == -1)
				type.ColumnType = ColumnType.VARBINARYMAX_mssql;

			// The default text is parsed for the column's type; for a known non-text type, a
			// default that prints as "()" is cleared, leaving no default.
			column.Default = Engine.ParseDefaultValue(Util.Helper.AsString(reader["ColumnDefault"]), column.DataType.ColumnType);
			if (!type.IsUnknown && !type.ColumnType.IsText() && column.Default.ToString() == "()")
				column.Default.Clear();
		}

		/// <inheritdoc />
		public override Table NewTable(QualifiedName name)
		{
			return new VerticaTable(name, this);
		}

		/// <inheritdoc />
		public override void FetchSingleTableIndexes(Table table)
		{
			table.ClearIndexes();

			// get primary key info from create script
			string defn = ExecuteScalar(
				$"select get_ddl_from_tables('{table.Name.ToString().Replace("'", "''")}') as ddl;",
				30).ToString();

			// The search ignores case and looks for "primary key (" only after the first "create
			// table", ending at the next ")"; if any marker is missing the method returns and the
			// table gets no index.
			int start = defn.ToLowerInvariant().IndexOf("create table ");
			if (start == -1)
				return;
			int first = defn.ToLowerInvariant().IndexOf("primary key (", start);
			if (first == -1)
				return;
			int second = defn.ToLowerInvariant().IndexOf(")", first + 1);
			if (second == -1)
				return;

			string fields = defn.Substring(first + "primary key (".Length, (second - first - "primary key (".Length));

			string name = "PrimaryKey";
			// The key is always named PrimaryKey, and an existing index of that name is reused;
			// DropIndexDdl relies on the same name when it drops the constraint.
			Meta.Model.Index index = table.FindIndex(name) ?? table.AddIndex(name);
			index.Type = IndexType.Primary;
			// Each comma-separated piece is trimmed and cut at its first space, so only its
			// leading word is kept as a column name.
			IEnumerable<string> cols = fields.Split(',')
				.Select(f => f.Trim())
				.Select(f => f.Split(' ')[0]);
			index.SetColumns(cols);
		}

		/// <inheritdoc />
		public override void FetchAllIndexesAtOnce()
		{
			// Runs one get_ddl_from_tables query per table.
			foreach (Table t in Tables)
				FetchSingleTableIndexes(t);
		}

		/// <inheritdoc />
		public override void FetchSingleTableConstraints(Table table)
		{
			// The inner select aliases the schema and table columns so SqlCondition can filter on
			// SchemaName and TableName, and its position column lets the outer query order the key
			// columns.
			string sql = @"
SELECT * FROM (
SELECT * FROM (
SELECT
	extended_table_schema AS SchemaName, extended_table_name AS TableName, extended_constraint_name, extended_column_name AS ColumnName,
	foreign_table_schema, foreign_table_name, foreign_column_name, constraint_key_position, constraint_key_position AS position
FROM v_catalog.foreign_keys
) k
WHERE " + table.Name.SqlCondition(Engine, "SchemaName", "TableName") + ") c ORDER BY position;";

			table.ClearConstraints();

			IDataReader reader = GetReader(sql, 30);
			try
			{
				while (reader.Read())
				{
					// Rows are ordered by key position, so every constraint's position-1 row
					// arrives before its later columns.
					int position = Convert.ToInt32(reader["constraint_key_position"]);

					var foreignName = new QualifiedName((string)reader["foreign_table_schema"], (string)reader["foreign_table_name"]);
					Table foreignTable = FindTable(foreignName);
					// Foreign keys that point at tables missing from the model are skipped.
					if (foreignTable == null)
						continue;

					string name = reader["extended_constraint_name"].ToString();
					// Position 1 creates the constraint, and later positions find it by name and
					// add one more column pair, so a two-column key gives one constraint with two
					// pairs.
					Meta.Model.Constraint constraint = position == 1 ? table.AddConstraint(name) : table.FindConstraint(name);
					constraint.Type = ConstraintType.ForeignKey;
					constraint.ForeignTableName = foreignTable.Name;
					constraint.AddFkColumn(reader["ColumnName"].ToString(), reader["foreign_column_name"].ToString());
				}
			}
			finally
			{
				reader?.Dispose();
			}
		}

		/// <inheritdoc />
		public override void FetchAllConstraintsAtOnce()
		{
			string sql = $@"
SELECT
	extended_table_schema AS SchemaName, extended_table_name AS TableName, extended_constraint_name, extended_column_name AS ColumnName,
	foreign_table_schema, foreign_table_name, foreign_column_name, constraint_key_position
FROM v_catalog.foreign_keys
ORDER BY extended_table_schema, extended_table_name, extended_constraint_name, constraint_key_position;";

			// All constraints are cleared up front because the rows below only add.
			Tables.ForEach(t => t.ClearConstraints());

			IDataReader reader = GetReader(sql, 30);
			try
			{
				// lastName caches the current table so FindTable runs once per run of rows. When a
				// table isn't found, lastName is not updated, so each of that table's rows is
				// looked up again and skipped.
				var lastName = new QualifiedName();
				Table table = null;
				while (reader.Read())
				{
					var name = new QualifiedName(Util.Helper.AsString(reader["SchemaName"]), (string)reader["TableName"]);
					if (name != lastName)
					{
						table = FindTable(name);
						if (table == null)
							continue;

						lastName = name;
					}
					// The ORDER BY puts position 1 first within each constraint, and the
					// add-or-find choice below depends on that.
					int position = Convert.ToInt32(reader["constraint_key_position"]);

					var foreignName = new QualifiedName((string)reader["foreign_table_schema"], (string)reader["foreign_table_name"]);
					Table foreignTable = FindTable(foreignName);
					if (foreignTable == null)
						continue;

					string cname = reader["extended_constraint_name"].ToString();
					Meta.Model.Constraint constraint = position == 1 ? table.AddConstraint(cname) : table.FindConstraint(cname);
					constraint.Type = ConstraintType.ForeignKey;
					constraint.ForeignTableName = foreignTable.Name;
					constraint.AddFkColumn(reader["ColumnName"].ToString(), reader["foreign_column_name"].ToString());
				}
			}
			finally
			{
				reader?.Dispose();
			}
		}

		/// <inheritdoc />
		public override TableFkInfo[] FetchAllForeignKeys()
		{
			const string sql = @"SELECT foreign_table_schema, foreign_table_name, foreign_column_name,
extended_table_schema AS SchemaName, extended_table_name AS TableName, extended_column_name, extended_constraint_name FROM v_catalog.foreign_keys;";

			IDataReader reader = GetReader(sql, 30);
			try
			{
				// The shared FkInfos list is cleared and refilled, and an array copy of it is
				// returned.
				FkInfos.Clear();
				while (reader.Read())
				{
					var table = new QualifiedName(Util.Helper.AsString(reader["SchemaName"]), reader["TableName"].ToString());
					var fTable = new QualifiedName(Util.Helper.AsString(reader["foreign_table_schema"]), reader["foreign_table_name"].ToString());
					// Only the constraint name takes the database's name-comparison mode; the
					// table names are plain qualified names.
					var name = new QualifiedName(reader["extended_constraint_name"].ToString(), NameComparisonMode);
					FkInfos.Add(new TableFkInfo
					{
						ConstraintName = name,
						TableName = table,
						ForeignTableName = fTable
					});
				}

				return FkInfos.ToArray();
			}
			finally
			{
				reader?.Dispose();
			}
		}

		/// <inheritdoc />
		public override DbDataAdapter GetAdapter(string sql)
		{
			// The adapter wraps a command from GetCommand, so it runs on NativeConnection with the
			// default 30-second timeout.
			return new VerticaDataAdapter((VerticaCommand)GetCommand(sql));
		}

		/// <inheritdoc />
		public override DbCommandBuilder GetCommandBuilder(DbDataAdapter adapter)
		{
			throw new NotImplementedException("Tools coming soon...");
		}

		/// <inheritdoc />
		public override DbCommand GetCommand(string sql, int timeout = 30)
		{
			return new VerticaCommand(sql, NativeConnection)
			{
				CommandTimeout = timeout
			};
		}

		/// <inheritdoc />
		public override DbParameter GetParameter(CommandParameter parameter)
		{
			// Only the parameter's name and value are passed, with no type or direction.
			return new VerticaParameter(parameter.Name, parameter.Value);
		}

		/// <inheritdoc />
		public override string ParameterName(int index)
		{
			// Parameters are named by position with an @ prefix, so index 3 gives "@3".
			return $"@{index}";
		}

		/// <inheritdoc />
		public override string DropTableDdl(QualifiedName tableName)
		{
			return "DROP TABLE " + Expanded(tableName) + ";";
		}

		/// <inheritdoc />
		public override void DropDatabase()
		{
			// Connects if needed and disconnects afterwards, so the database ends up disconnected
			// either way.
			if (!Connected)
				Connect();

			// A commit is sent first so that no transaction is left open when DROP DATABASE runs.
			ExecuteSql("commit;");
			ExecuteSql("DROP DATABASE " + Name.Name + ";");

			if (Connected)
				Disconnect();
		}

		/// <inheritdoc />
		public override string DropIndexDdl(Meta.Model.Index index)
		{
			// Only primary keys are handled here: they are dropped as the PrimaryKey constraint
			// that FetchSingleTableIndexes names.
			if (!index.IsPrimary)
				return base.DropIndexDdl(index);

			return "ALTER TABLE " + Expanded(index.TableName) + " DROP CONSTRAINT PrimaryKey;";
		}

		/// <inheritdoc />
		public override LoadMode OptimalLoadMode(IEnumerable<ColumnDataType> dataTypes)
		{
			// Bulk loading is chosen for every set of column types.
			return LoadMode.Bulk;
		}

		/// <inheritdoc />
		protected override DbParameter GetParameter(string name, ParameterDirection direction, ColumnType dataType, int size)
		{
			// The generic column type is translated through GetVctType, which throws for types it
			// does not map.
			return new VerticaParameter(name, GetVctType(dataType), size)
			{
				Direction = direction
			};
		}

		private static VerticaType GetVctType(ColumnType vendorType)
		{
			// Maps generic types onto a few Vertica parameter types. Every integer size and YEAR
			// widen to BigInt, and decimals, money and intervals become Double. Timestamps and
			// datetimes become DateTime. Text becomes VarChar, or LongVarChar for the MAX, TEXT,
			// XML and long types.
			switch (vendorType)
			{
				case ColumnType.UI1:
				case ColumnType.I1:
				case ColumnType.I2:
				case ColumnType.UI2:
				case ColumnType.I3:
				case ColumnType.UI3:
				case ColumnType.I4:
				case ColumnType.UI4:
				case ColumnType.I8:
				case ColumnType.UI8:
				case ColumnType.YEAR: return VerticaType.BigInt;
				case ColumnType.FLOAT:
				case ColumnType.DOUBLE:
				case ColumnType.DECIMAL:
				case ColumnType.MONEY_FRAC4:
				case ColumnType.MONEY_FRAC2:
				case ColumnType.SMALLMONEY_mssql:
				case ColumnType.TIMESPAN:
				case ColumnType.INTERVAL: return VerticaType.Double;
				case ColumnType.DATE: return VerticaType.Date;
				case ColumnType.DATETIME:
				case ColumnType.DATETIME2_mssql:
				case ColumnType.SMALLDATETIME_mssql: return VerticaType.DateTime;
				case ColumnType.TIME: return VerticaType.Time;
				case ColumnType.TIMESTAMP:
				case ColumnType.TIMESTAMP_BIN: return VerticaType.DateTime;
				case ColumnType.CHAR:
				case ColumnType.VARCHAR:
				case ColumnType.NCHAR:
				case ColumnType.NVARCHAR:
				case ColumnType.NVARCHARMAX_mssql:
				case ColumnType.GUID:
				case ColumnType.ROWID_ora:
				case ColumnType.UROWID_ora:
					return VerticaType.VarChar;
				case ColumnType.VARCHARMAX_mssql:
				case ColumnType.TEXT:
				case ColumnType.NTEXT:
				case ColumnType.XML:
				case ColumnType.LONG_ora:
					return VerticaType.LongVarChar;
				case ColumnType.BIT:
				case ColumnType.BOOLEAN:
					return VerticaType.Boolean;
				case ColumnType.BINARY:
				case ColumnType.RAW_ora:
					return VerticaType.Binary;
				case ColumnType.VARBINARY:
					return VerticaType.VarBinary;
				case ColumnType.IMAGE_mssql:
				case ColumnType.BLOB:
				case ColumnType.LONG_RAW_ora:
					return VerticaType.LongVarBinary;
				default:
					// Unmapped types throw SwitchExpressionException carrying the value.
					throw new SwitchExpressionException(vendorType);
			}
		}

		/// <inheritdoc />
		public override async Task<(bool Success, TableSizeInformation[] Sizes)> GetApproximateTableSizesAsync(QualifiedName[] tableNames)
		{
			// Sizes come from joining tables with storage_containers; the filter SQL built from
			// tableNames on table_schema and table_name is inserted before the ORDER BY.
			string sql = $@"SELECT 
			extended_row_size_estimate as DataLength,
			anchor_table_name as TableName,
			row_count as RecordCount,
			table_schema as TableSchema
		FROM
			tables
			INNER JOIN storage_containers USING(table_id)
			{GetTableFilterSql(tableNames, "table_schema", "table_name").ToString()} c ORDER BY 2
			;";

			var results = new List<TableSizeInformation>();

			var reader = GetDbReader(sql, 30);
			// An exception thrown while reading is held until the reader is disposed, then
			// rethrown through ExceptionDispatchInfo with its original stack trace.
			Exception exception = null;
			try
			{
				while (await reader.ReadAsync())
				{
					results.Add(new TableSizeInformation
					{
						Name = new QualifiedName(reader["TableSchema"].ToString(), reader["TableName"].ToString()),
						Bytes = reader["DataLength"].ToLong(),
						RecordCount = reader["RecordCount"].ToLong()
					});
				}
			}
			catch (Exception ex)
			{
				exception = ex;
			}

			if (reader != null)
				await reader.DisposeAsync();

			if (exception != null)
				ExceptionDispatchInfo.Capture(exception).Throw();

			// Success is always reported as true, because failures surface as exceptions instead.
			return (true, results.ToArray());
		}

		/// <inheritdoc />
		public override string[] ForeignKeySql(QualifiedName tableName, Meta.Model.Constraint cstr)
		{
			// Builds a single ALTER TABLE ... ADD CONSTRAINT statement, with the constraint text
			// taken from its own Ddl method.
			return new[]
			{
			    "ALTER TABLE " + Expanded(tableName) + " ADD CONSTRAINT " + cstr.Ddl(this, false)
			};
		}
	}
}
