/*
 * Reads the catalog of a DB2 database on IBM i through the parent server's OLE DB connection,
 * querying QSYS2 catalog views and filling the shared model's schemas, tables, columns, indexes
 * and foreign keys. All queries run on that one connection, which GetCommand opens if it is
 * closed. Columns, indexes and constraints are attached to tables looked up by name, so the tables
 * must already be in the model; rows whose table is missing are logged and skipped. Single-table
 * and all-at-once fetches share the same SQL builders, differing only in the table filter. Creator
 * registers the database and column factories for this engine type.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.OleDb;
using System.Linq;
using System.Runtime.Versioning;
using System.Threading.Tasks;

using Meta;
using Meta.Interfaces;
using Meta.Model;

using MetaAdapter.Dbs.OleDb;

using Util;
using Util.Extensions;

namespace MetaAdapter.Dbs.Db2.iSeries
{
	/// <summary>
	/// Represents an IBM iSeries database and its components.
	/// </summary> 
	[SupportedOSPlatform("Windows")]
	public class Db2iSeriesDatabase : OleDbDatabase
	{
		/// <summary>
		/// Counts column rows read in the current column fetch; both column fetches reset it to
		/// zero and the column reader logs it on failure, so a log entry shows how far the fetch
		/// got before the failing row.
		/// </summary>
		private int columnCount = 0;

		/// <summary>
		/// Represents a database on a particular database-server.
		/// </summary> 
		public Db2iSeriesDatabase(Server parentServer, string name)
			: base(parentServer, name)
		{
		}

		/// <summary> 
		/// Creates a new instance of Db2iSeriesDatabase.
		/// </summary>
		public Db2iSeriesDatabase(ConnInfo info) : this(new Db2iSeriesServer(info), info.Database)
        {
			// Keeps the connection details that BasicDescription and DefaultSchema read.
			Info = info;
        }

		/// <summary> 
		/// Register this database as buildable by Dbms.
		/// </summary>
		public static new void Creator()
		{
			// Until this runs, no factory is keyed under EngineType.DB2iSeries; the entry builds a
			// database from connection info, and assigning by key replaces any earlier factory for
			// the engine.
			IDatabase.creators[EngineType.DB2iSeries] = (info) => new Db2iSeriesDatabase(info);
			// Registers the column factory under the same engine key; it is called with the engine
			// and the column name.
			TableColumn.Creator[EngineType.DB2iSeries] = (engine, name) => new Db2iSeriesColumn(name, engine);
        }

		/// <summary>
		/// Indicates whether the database reports its names <see cref="IdentifierComparisonMode.Insensitive"/> or not.
		/// </summary>
		public override IdentifierComparisonMode NameComparisonMode => IdentifierComparisonMode.UppercasedInsensitive;

		// -------------------------------------------------------------------
		public override ApproximateTableSizesMode ApproximateTableSizesCapability => ApproximateTableSizesMode.AllTables;

		/// <summary>
		/// Reports that the all-at-once fetches below are available; each reads every included
		/// table with one or two queries per kind of object instead of one set per table.
		/// </summary>
		public override bool CanReadAllMetadataAtOnce { get { return true; } }

        /// <summary>
		/// Determines the optimal load mode for this engine, based on the data types in the database.
		/// </summary>
		public override LoadMode OptimalLoadMode(System.Collections.Generic.IEnumerable<ColumnDataType> dataTypes)
		{
			// The data types passed in are not inspected; every load uses single-row variable
			// binding.
			return LoadMode.SingleRowVarBinding;
		}

		/// <summary>
		/// Returns a typed version of the internal [NativeConnection] connection object associated with the parent server.
		/// </summary> 
		public OleDbConnection NativeConnection => (OleDbConnection)ParentServer.Connection.DbConnection;

        // -------------------------------------------------------------------
        public override void Connect()
        {
			// The SSH tunnel comes up before the connection opens; if selecting the database or
			// opening fails, the tunnel is closed again and the original exception is rethrown
			// unchanged.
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

			ParentServer.Version = ParentServer.Connection.DbConnection.ServerVersion;
            // Splits the provider's version string on dots: "07.04.0000" gives MinorVersion 4 and
            // BuildVersion 0, while a string with fewer parts leaves the missing fields unchanged.
            var pieces = ParentServer.Version.SplitSimple('.');
            if (pieces.Length >= 2) ParentServer.MinorVersion = Convert.ToInt32(pieces[1]);
            if (pieces.Length >= 3) ParentServer.BuildVersion = Convert.ToInt32(pieces[2]);
        }

        // -------------------------------------------------------------------
        /// <summary>
        /// Adds the specified <see cref="CommandParameter"/> to a db command.
        /// </summary> 
        public override void AddParameterToCommand(DbCommand command, CommandParameter parameter)
		{
            // OLE DB binds text-command parameters by position, not by name, so parameters must be
            // added in the order their placeholders appear in the SQL; the cast throws for a
            // command of another provider.
            OleDbParameter myDbParameter = new (parameter.Name, parameter.Value);
			((OleDbCommand)command).Parameters.Add(myDbParameter);
        }

        // -------------------------------------------------------------------
        /// <summary>
        /// Gets a fresh DbDataAdapter (required for some data sources).
        /// </summary> 
        public override DbDataAdapter GetAdapter(string sql)
        {
            // The adapter runs on the shared server connection rather than on a new one.
            return new OleDbDataAdapter(sql, NativeConnection);
        }

        // -------------------------------------------------------------------
        /// <summary>
        /// Gets a fresh DbCommandBuilder (required for some data sources).
        /// </summary> 
        public override DbCommandBuilder GetCommandBuilder(DbDataAdapter adapter)
        {
            // The adapter must come from GetAdapter, because the cast to OleDbDataAdapter throws
            // for any other provider's adapter.
            return new OleDbCommandBuilder((OleDbDataAdapter)adapter);
        }

        // -------------------------------------------------------------------
        /// <summary>
        /// Gets a fresh DbCommand (required for some data sources).
        /// </summary> 
        public override DbCommand GetCommand(string sql, int timeout = 30)
        {
			// Opens the shared connection on demand, so every command, and ExecuteSql through it,
			// runs on an open connection; the timeout is in seconds, 30 by default.
			if (NativeConnection.State != ConnectionState.Open) NativeConnection.Open();
			return new OleDbCommand(sql, NativeConnection){ CommandTimeout = timeout };
        }

        /// <summary>
        /// Gets a database parameter.
        /// </summary>
        protected override DbParameter GetParameter(string name, ParameterDirection direction, ColumnType dataType, int size)
		{
			return new OleDbParameter(name, NativeDataType(dataType), size){ Direction = direction };
		}

		/// <summary>
		/// Executes a non-query/command SQL and returns the number of records affected.
		/// </summary>
		public override int ExecuteSql(string sqlCommand, int timeout = 30)
		{
			// Goes through GetCommand, so the connection is opened first if needed, and returns
			// ExecuteNonQuery's count of affected rows.
			using var command = GetCommand(sqlCommand, timeout);
			return command.ExecuteNonQuery();
		}

        /// <summary>
        /// Gets a simple text representation of the instance.
        /// </summary>
        public override string BasicDescription
		{
			get
			{
				// With a server set this gives "host:DATABASE"; a null, empty or whitespace server
				// yields just the database name.
				if (!string.IsNullOrWhiteSpace(Info.Server)) return Info.Server + ":" + Name.Name;
				return Name.Name;
			}
		}

		/// <summary>
		/// Drops the database from it's parent server.
		/// </summary>
		public override void DropDatabase()
		{
            // Connects on demand and runs the two statements in order on that connection;
            // Disconnect is reached only when both succeed, since an exception from either
            // propagates first.
            if (!Connected) Connect();
            ExecuteSql("CLOSE SAVEPOINT");
            ExecuteSql("DROP SAVEPOINT " + Name.Name + " ON ROLLBACK DELETE TRANSACTION");
            Disconnect();
        }

		/// <summary>
		/// Gets a standard formatted default schema associated with the database.
		/// </summary>
		public override string DefaultSchema => Info?.Username?.Replace("\\Admin", string.Empty) ?? string.Empty;

        // -------------------------------------------------------------------
        /// <summary>
        /// Retrieves a list of schema names in the database (aka Owner/Template) if available.
        /// </summary>
        public override void FetchSchemas()
        {
            // Clearing first means a repeated call replaces the schema list instead of appending
            // to it.
            ClearSchemas();
            // The database name fills {0} uppercased with single quotes doubled, so a name o'x
            // becomes 'O''X' inside the literal and is compared against SYSTEM_SCHEMA_NAME.
            const string SQL = @"
				SELECT SCHEMA_NAME
				FROM QSYS2.SYSSCHEMAS
				WHERE SYSTEM_SCHEMA_NAME = '{0}'
				ORDER BY SCHEMA_NAME
				";
            using IDataReader Reader = GetReader(string.Format(SQL, Name.Name.ToUpperInvariant().Replace("'", "''")));
            while (Reader.Read())
            {
                // Trailing blanks are trimmed from the catalog value before the schema is added.
                var schema = Reader["SCHEMA_NAME"].ToString()?.TrimEnd();
                AddSchema(schema);
            }
        }

        // -------------------------------------------------------------------
        // TABLES

        /// <summary>
        /// Creates a new <see cref="Db2iSeriesTable"/> for the specified table name.
        /// </summary>
        public override Meta.Model.Table NewTable(QualifiedName name)
        {
			return new Db2iSeriesTable(name, this);
        }

		/// <summary>
		/// Retrives a list of tables in the database.
		/// </summary>
		public override void FetchTables(bool includeViews)
        {
            // Lists only rows with TABLE_TYPE 'T' in the schema named like the database that also
            // pass the schema include filter.
            ClearTables();
            const string SQL = @"
				SELECT TABLE_NAME, TABLE_SCHEMA 
				FROM QSYS2.SYSTABLES 
				WHERE TABLE_SCHEMA = '{0}' AND TABLE_TYPE = 'T' AND SCHEMA_IS_INCLUDED({1})
			";
            // The database name is escaped as in FetchSchemas, and SchemaIncludeFilter supplies
            // the SQL placed inside SCHEMA_IS_INCLUDED for TABLE_SCHEMA.
            var indexSQL = string.Format(SQL, Name.Name.ToUpperInvariant().Replace("'", "''"), SchemaIncludeFilter("TABLE_SCHEMA"));
            using IDataReader Reader = GetReader(indexSQL);
            while (Reader.Read())
            {
                var name = Reader["TABLE_NAME"].ToString()?.TrimEnd();
                var schema = Reader["TABLE_SCHEMA"].ToString()?.TrimEnd();
                AddTable(new QualifiedName(schema, name));
            }
        }

      	/// <summary>
      	/// Reads byte size and row count from SYSTABLES in one query, limited by the schema include
      	/// filter and by GetTableFilterSql for the requested names. Each name is resolved with the
      	/// engine's uppercased-insensitive comparison mode. The result is always flagged as
      	/// successful; a query or conversion error propagates as an exception instead.
      	/// </summary>
      	public override async Task<(bool Success, TableSizeInformation[] Sizes)> GetApproximateTableSizesAsync(QualifiedName[] tableNames)
        {
			var sql =
				@$"SELECT
	                table_name,
					TABLE_SCHEMA,
	                DATA_SIZE AS size_in_bytes,
	                NUMBER_ROWS AS rows
                FROM QSYS2.SYSTABLES
                WHERE SCHEMA_IS_INCLUDED({SchemaIncludeFilter("TABLE_SCHEMA")}) {GetTableFilterSql(tableNames, "TABLE_NAME", "TABLE_SCHEMA")}";

				var info = new List<TableSizeInformation>();
				await using var reader = GetDbReader(sql);
				while (await reader.ReadAsync())
				{
					var schema = reader["TABLE_SCHEMA"].ToString();
					var name = reader["TABLE_NAME"].ToString();
					// DATA_SIZE and NUMBER_ROWS are converted to long, so values beyond the int
					// range are kept.
					var bytes = reader["size_in_bytes"].ToLong();
					var rows = reader["rows"].ToLong();
					var resolvedName = QualifiedName.ParsedCaseSensitivity(new QualifiedName(schema, name), NameComparisonMode);
					info.Add(new ()
					{
						Name = resolvedName,
						Bytes = bytes,
						RecordCount = rows
					});
				}

			return (true, info.ToArray());
        }

        public override string DropTableDdl(QualifiedName tableName)
        {
            // RESTRICT stops the drop when dependent objects exist instead of removing them along
            // with the table.
            return @"DROP TABLE " + Expanded(tableName) + " RESTRICT";
        }

        // -------------------------------------------------------------------
        // COLUMNS

        /// <summary>
        /// Builds the SQL that retrieves the columns of one table, or of all tables when no name is given.
        /// </summary>
        private string GetTableColumnSpecificCommandText(QualifiedName tableName)
        {
	        // Servers with major version 6 or lower get a query without the IDENTITY_* columns;
	        // the column reader checks the same condition before reading them, so the two must
	        // change together. COALESCE takes LENGTH and falls back to CHARACTER_MAXIMUM_LENGTH
	        // when LENGTH is null.
	        if (MajorVersion <= 6) {
		        const string LegacySQL = @"
					SELECT TABLE_NAME, TABLE_SCHEMA, ORDINAL_POSITION, COLUMN_NAME, IS_NULLABLE, DATA_TYPE
							, COALESCE(LENGTH, CHARACTER_MAXIMUM_LENGTH) AS LENGTH
							, NUMERIC_PRECISION
							, NUMERIC_SCALE
							, COLUMN_DEFAULT
						FROM QSYS2.SYSCOLUMNS
						WHERE TABLE_SCHEMA = '{0}' AND SCHEMA_IS_INCLUDED({1}){2}
						ORDER BY TABLE_NAME, ORDINAL_POSITION";
				// FetchAllTableColumnsAtOnce passes null here to read every table of the
				// database's schema, while FetchSingleTableColumns passes its table's name.
				return string.Format(LegacySQL, this.Name.Name.ToUpperInvariant().Replace("'", "''"), this.SchemaIncludeFilter("TABLE_SCHEMA"), this.TableFilter(tableName, "TABLE_SCHEMA", "TABLE_NAME"));
	        }


            const string SQL = @"
				SELECT TABLE_NAME, TABLE_SCHEMA, ORDINAL_POSITION, COLUMN_NAME, IS_NULLABLE, DATA_TYPE
						, COALESCE(LENGTH, CHARACTER_MAXIMUM_LENGTH) AS LENGTH
						, NUMERIC_PRECISION
						, NUMERIC_SCALE
						, COLUMN_DEFAULT
						, IDENTITY_GENERATION
						, IDENTITY_START
						, IDENTITY_INCREMENT
					FROM QSYS2.SYSCOLUMNS
					WHERE TABLE_SCHEMA = '{0}' AND SCHEMA_IS_INCLUDED({1}){2}
					ORDER BY TABLE_NAME, ORDINAL_POSITION";
            // Ordering by TABLE_NAME then ORDINAL_POSITION keeps each table's columns together and
            // in declared order, which the all-at-once reader depends on.
            return string.Format(SQL, this.Name.Name.ToUpperInvariant().Replace("'", "''"), this.SchemaIncludeFilter("TABLE_SCHEMA"), this.TableFilter(tableName, "TABLE_SCHEMA", "TABLE_NAME"));
        }

        /// <summary>
        /// Adds a column read from the current record to the specified table.
        /// </summary>
        /// <param name="table">The table the column belongs to.</param>
        /// <param name="reader">The db reader.</param>
        private void AddColumnFetchTableColumnDbFetchColumn(Meta.Model.Table table, IDataRecord reader)
        {
	        // A failure on any row is logged with the running column count and the record, and
	        // that row is skipped so the fetch continues; a column already added before the
	        // failure stays in the table.
	        try
	        {
		        columnCount++;
		        var name = reader["COLUMN_NAME"].ToString();
		        var nullable = reader["IS_NULLABLE"].ToString();
		        var dataTypeName = (reader["DATA_TYPE"].ToNullableString() ?? string.Empty).TrimEnd();
		        var length = reader["LENGTH"].ToNullableInteger();
		        var precision = reader["NUMERIC_PRECISION"].ToNullableInteger();
		        var scale = reader["NUMERIC_SCALE"].ToNullableInteger();
		        var defaultValue = reader["COLUMN_DEFAULT"].ToNullableString();

		        var c = table.AddColumn(name);
		        // Only IS_NULLABLE "N" sets NotNull; any other value, including null, leaves it
		        // false.
		        c.NotNull = (nullable == "N");
		        c.ParseTypeName(dataTypeName);
		        // The default is parsed after ParseTypeName because it needs the column type that
		        // call sets.
		        c.Default = Engine.ParseDefaultValue(defaultValue, c.DataType.ColumnType);
		        // A null LENGTH makes the lifted comparison false, so precision falls back to
		        // NUMERIC_PRECISION: LENGTH 40 gives 40, LENGTH null with NUMERIC_PRECISION 10
		        // gives 10. LENGTH above 32767 also falls back, and with neither the type keeps
		        // its own precision.
		        if (length <= Int16.MaxValue) c.DataType.Precision = length.Value;
		        else if (precision.HasValue) c.DataType.Precision = precision.Value;
		        if (scale.HasValue) c.DataType.Scale = scale.Value;
		        // Identity data is read only on servers above version 6, matching the query chosen
		        // in GetTableColumnSpecificCommandText; only IDENTITY_GENERATION "D" counts as
		        // incrementing, with a null seed taken as 0 and a null increment as 1.
		        if (MajorVersion > 6)
		        {
			        c.Incrementing = reader["IDENTITY_GENERATION"].ToNullableString() == "D";
			        if (c.Incrementing)
			        {
				        var seed = reader["IDENTITY_START"].ToNullableInteger();
				        var increment = reader["IDENTITY_INCREMENT"].ToNullableInteger();
				        c.IncrementingSeed = seed ?? 0;
				        c.IncrementingIncrement = increment ?? 1;
			        }
		        }
	        }
	        catch (Exception ex)
	        {
		        Util.Helper.DebugLog(ex);
		        Util.Helper.DebugLog("Last col op# " + columnCount, null, null);
		        Util.Helper.DebugLog(reader);
	        }
        }

        public override void FetchSingleTableColumns(Meta.Model.Table table, bool includeViews)
        {
	        // Every returned row is added to the given table without checking TABLE_NAME, so the
	        // table filter in the query is what limits rows to that table.
	        this.columnCount = 0;
	        table.ClearColumns();
	        var SQL = GetTableColumnSpecificCommandText(table.Name);

	        using var reader = GetReader(SQL);
	        while (reader.Read())
		        this.AddColumnFetchTableColumnDbFetchColumn(table, reader);
        }

        // -------------------------------------------------------------------
        public override void FetchAllTableColumnsAtOnce()
        {
            // Columns of every known table are cleared before one query reads all columns of the
            // included schemas.
            this.columnCount = 0;

            // Clear the collections first.
            foreach (var T in Tables) T.ClearColumns();

            var SQL = GetTableColumnSpecificCommandText(null);

            using var reader = GetReader(SQL);
            Meta.Model.Table currentTable = null;
            while (reader.Read())
            {
                var schemaName = reader["TABLE_SCHEMA"].ToString();
                var tableName = reader["TABLE_NAME"].ToString();
                var ordinal = reader["ORDINAL_POSITION"].ToInteger();
                // Rows arrive grouped by table in ordinal order, so ordinal 1 marks a new table
                // and the lookup happens only there. If that table is not in the model,
                // currentTable stays null and every following row up to the next ordinal 1 is
                // skipped too.
                if (ordinal == 1)
                {
                    var theTableName = new QualifiedName(schemaName, tableName);
                    currentTable = FindTable(theTableName);
                    if (currentTable == null)
                    {
                        Util.Helper.DebugLog("? Table Not Found", $"Table: {schemaName}:{tableName} (Ordinal Position: {ordinal})", null);
                        continue;
                    }
                }
                if (currentTable != null) AddColumnFetchTableColumnDbFetchColumn(currentTable, reader);
            }
        }

        // -------------------------------------------------------------------
        // INDEXES

        /// <summary>
        /// Retrives a list of indexes of a table.
        /// </summary>
        public override void FetchSingleTableIndexes(Meta.Model.Table table)
        {
			// Indexes are rebuilt from two queries in order: constraint rows with column lists,
			// then key constraint columns with ordinals; both write into indexes found or created
			// by constraint name on the same table.
			table.ClearIndexes();
			FetchIndexes(table.Name);
			FetchPrimaryKeys(table.Name);
		}

        public override void FetchAllIndexesAtOnce()
        {
			// Same two-step rebuild as the single-table fetch, with no table filter so every
			// included table is read.
			foreach (var t in Tables) t.ClearIndexes();
			FetchIndexes();
			FetchPrimaryKeys();
		}

		/// <summary>
		/// Each constraint row becomes an index on its table, found or created by constraint name,
		/// so a later FetchPrimaryKeys call writes to the same index. The schema filters use
		/// COALESCE, falling back to CONSTRAINT_SCHEMA when TABLE_SCHEMA is null.
		/// </summary>
		protected override void FetchIndexes(QualifiedName tableNameFilter = null)
		{
            const string SQL = @"
				SELECT TABLE_NAME, TABLE_SCHEMA, CONSTRAINT_NAME, CONSTRAINT_TYPE, COLUMN_NAMES
					FROM QSYS2.SYSCST
					WHERE SCHEMA_IS_INCLUDED({0}){1}
				";
            var SQL2 = SQL.FormatString(SchemaIncludeFilter("COALESCE(TABLE_SCHEMA, CONSTRAINT_SCHEMA)"), TableFilter(tableNameFilter, "COALESCE(TABLE_SCHEMA, CONSTRAINT_SCHEMA)", "TABLE_NAME"));
			
            using IDataReader Reader = GetReader(SQL2);
            while (Reader.Read())
            {
                Meta.Model.Index index;
                var schemaName = Reader["TABLE_SCHEMA"].ToString();
                var tableName = Reader["TABLE_NAME"].ToString();

				var constraintName = Reader["CONSTRAINT_NAME"].ToString();
                var constraintType = Reader["CONSTRAINT_TYPE"].ToString();
                var columns = Reader["COLUMN_NAMES"].ToString();

                Meta.Model.Table table = FindTable(schemaName, tableName);

                if (table == null)
                {
                    Util.Helper.DebugLog("Index Table Not Found", $"Constraint: {constraintName} (Table: {schemaName}:{tableName})", null);
                    continue;
                } 

				index = table.GetOrAddIndex(constraintName);

				// Only PRIMARY KEY and UNIQUE set the type; any other constraint type keeps the
				// index's current type.
				index.Type = constraintType switch
				{
					"PRIMARY KEY" => IndexType.Primary,
					"UNIQUE" => IndexType.Unique,
					_ => index.Type,
				};

				// COLUMN_NAMES holds a comma-separated list; "ID, CODE" becomes columns ID and
				// CODE after trimming.
				columns.SplitSimple(',').Select(v => v.Trim()).ForEach(a => index.AddColumn(a));
            }
        }

		/// <summary>
		/// Retrives a list of primary keys for tables and their columns.
		/// </summary>
		private void FetchPrimaryKeys(QualifiedName tableNameFilter = null)
		{
            const string SQL = @"
				SELECT TABLE_NAME, TABLE_SCHEMA, CONSTRAINT_NAME, CONSTRAINT_TYPE, ORDINAL_POSITION, COLUMN_NAME
					FROM QSYS2.SYSCSTCOL
					INNER JOIN QSYS2.SYSKEYCST USING(TABLE_NAME, TABLE_SCHEMA, CONSTRAINT_NAME)
					WHERE SCHEMA_IS_INCLUDED({0}){1}
				ORDER BY CONSTRAINT_NAME, TABLE_NAME, TABLE_SCHEMA, ORDINAL_POSITION"; // IMPORTANT! otherwise index column order will be wrong
            var SQL2 = string.Format(SQL, SchemaIncludeFilter("TABLE_SCHEMA"), TableFilter(tableNameFilter, "TABLE_SCHEMA", "TABLE_NAME"));
            
            using IDataReader Reader = GetReader(SQL2);
            
            // Holds the index being filled across rows, since each constraint's later column rows
            // follow its ordinal-1 row in the sort order.
            Meta.Model.Index index = null;
            while (Reader.Read())
            {
	            var ordinal = Reader["ORDINAL_POSITION"].ToInteger();
                var columnName = Reader["COLUMN_NAME"].ToString();
                // Only the first column row looks up the table and index; later rows append to the
                // index chosen there. When the table is missing, index is reset to null so that
                // constraint's remaining columns are dropped rather than added to the previous
                // index.
                if (ordinal == 1)
                {
	                var schemaName = Reader["TABLE_SCHEMA"].ToString();
	                var tableName = Reader["TABLE_NAME"].ToString();
                    var indexName = Reader["CONSTRAINT_NAME"].ToString();
                    var constraintType = Reader["CONSTRAINT_TYPE"].ToString();

                    var table = FindTable(schemaName, tableName);

                    if (table == null)
                    {
	                    Util.Helper.DebugLog("PK Table Not Found", $"Constraint: {indexName} (Table: {schemaName}:{tableName})", null);
	                    index = null;
	                    continue;
                    }

					index = table.GetOrAddIndex(indexName);
					index.Type = constraintType switch
					{
						"PRIMARY KEY" => IndexType.Primary,
						"UNIQUE" => IndexType.Unique,
						_ => index.Type,
					};
                }
                index?.AddColumn(columnName);
            }
		}

		public override TableIndexInfo[] FetchAllIndexes()
		{
			// Rebuilds IndexInfos from scratch on every call, one entry per distinct table and
			// constraint name in SYSCSTCOL.
			IndexInfos.Clear();
            var SQL = @"
				SELECT distinct TABLE_NAME, TABLE_SCHEMA, CONSTRAINT_NAME
					FROM QSYS2.SYSCSTCOL
					WHERE SCHEMA_IS_INCLUDED(" + SchemaIncludeFilter("TABLE_SCHEMA") + @")
				ORDER BY TABLE_NAME, TABLE_SCHEMA";
            using IDataReader reader = GetReader(SQL);
            while (reader.Read())
            {
				IndexInfos.Add(new TableIndexInfo
				{
					IndexName = reader["CONSTRAINT_NAME"].ToString(),
					TableName = new (reader["TABLE_SCHEMA"].ToString().Trim(), reader["TABLE_NAME"].ToString().TrimEnd())
				});
            }
            return IndexInfos.ToArray();
		}

		/// <summary>
		/// Gets the SQL code required to drop the specicified index.
		/// </summary>
		public override string DropIndexDdl(Meta.Model.Index index)
		{
			// A primary key is removed as a table constraint through ALTER TABLE on its owning
			// table, with RESTRICT; every other index uses the base class DDL.
			if (!index.IsPrimary) return base.DropIndexDdl(index);
			return "ALTER TABLE " + Expanded(index.TableName) + " DROP PRIMARY KEY RESTRICT";
		}


		// -------------------------------------------------------------------
		// CONSTRAINTS

		public override void FetchSingleTableConstraints(Meta.Model.Table table)
		{
			// Only foreign keys are loaded as constraints; clearing first means the fetch rebuilds
			// the table's list.
			table.ClearConstraints();
			FetchForeignKeys(table.Name);
		}

        public override void FetchAllConstraintsAtOnce()
        {
			// Clears constraints on every known table, then loads all foreign keys with no table
			// filter.
			foreach (var t in Tables) t.ClearConstraints();
			FetchForeignKeys();
		}

		/// <summary>
		/// Follows the same row pattern as FetchPrimaryKeys: the ordinal-1 row of each constraint
		/// resolves both tables and creates the constraint, and later rows add column pairs to it.
		/// </summary>
		private void FetchForeignKeys(QualifiedName tableNameFilter = null)
        {
			const string SQL = @"
				SELECT CONSTRAINT_NAME, ORDINAL_POSITION, COLUMN_NAME
						, TABLE_NAME, TABLE_SCHEMA
						, REFERENCED_TABLE_NAME, REFERENCED_TABLE_SCHEMA
						, UPDATE_RULE, DELETE_RULE, REFERENCED_COLUMN_NAME
					FROM QSYS2.SYSREFCST
					WHERE SCHEMA_IS_INCLUDED({0}){1}
				ORDER BY CONSTRAINT_NAME, ORDINAL_POSITION"; // IMPORTANT! otherwise index column order will be terrble
            var SQL2 = string.Format(SQL, SchemaIncludeFilter("TABLE_SCHEMA"), TableFilter(tableNameFilter, "TABLE_SCHEMA", "TABLE_NAME"));

            using IDataReader Reader = GetReader(SQL2);
            
            Meta.Model.Constraint constraint = null;
            while (Reader.Read())
            {
                var ordinal = Reader["ORDINAL_POSITION"].ToInteger();
                var columnName = Reader["COLUMN_NAME"].ToString();
                var refColumnName = Reader["REFERENCED_COLUMN_NAME"].ToString();
                if (ordinal == 1)
                {
                    var schemaName = Reader["TABLE_SCHEMA"].ToString();
                    var tableName = Reader["TABLE_NAME"].ToString();

                    var refSchemaName = Reader["REFERENCED_TABLE_SCHEMA"].ToString();
					var refTableName = Reader["REFERENCED_TABLE_NAME"].ToString();

					var constraintName = Reader["CONSTRAINT_NAME"].ToString();

					var table = FindTable(schemaName, tableName);
					var refTable = FindTable(refSchemaName, refTableName);

                    // Both the owning and the referenced table must be in the model; if either is
                    // missing the constraint is reset to null and its column pairs are skipped
                    // until the next ordinal-1 row.
                    if (table == null)
                    {
	                    Util.Helper.DebugLog("FK Table Not Found", $"Constraint: {constraintName} (Table: {schemaName}:{tableName})", null);
	                    constraint = null;
	                    continue;
                    }

                    if (refTable == null)
                    {
	                    Util.Helper.DebugLog("FK Table Not Found", $"Constraint: {constraintName} (Table: {refSchemaName}:{refTableName}, referenced)", null);
	                    constraint = null;
	                    continue;
                    }

                    constraint = table.AddConstraint(constraintName);
					// The referenced name comes from the found model table rather than from the
					// raw catalog values.
					constraint.ForeignTableName = refTable.Name;
					constraint.Type = ConstraintType.ForeignKey;
				}
                // Each row pairs a local column with the referenced column at the same position;
                // the row with ordinal 2 adds the second pair.
                constraint?.AddFkColumn(columnName, refColumnName);
            }
        }
    }
}
