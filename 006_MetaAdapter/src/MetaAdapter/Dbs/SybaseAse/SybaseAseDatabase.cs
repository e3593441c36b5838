/*
 * Adapts the generic database model to Sybase ASE. It registers this engine's factories, opens the
 * connection through an SSH tunnel, and fills the model's schemas, tables, columns, indexes and
 * foreign keys from catalog queries. Each Fetch pair works the same way: a private method builds
 * the SELECT, optionally filtered to one table, and a Define method turns each row into model
 * objects. The all-at-once variants clear every table first and route each row to its table with
 * FindTable, silently dropping rows whose table is unknown. Connect must run before any query,
 * because every command is bound to NativeConnection.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Threading.Tasks;
using AdoNetCore.AseClient;
using Meta;
using Meta.Interfaces;
using Util;
using Util.Extensions;

using Meta.Model;


namespace MetaAdapter.Dbs.SybaseAse;

/// <summary>
/// Primary constructor used when a server object already exists; the ConnInfo overload below builds
/// its own server.
/// </summary>
public class SybaseAseDatabase(Server parentServer, string name) : Database(parentServer, name), IDatabaseList
{
    #region Constructors

    /// <summary>
    /// Creates a fresh SybaseAseServer from the connection info and keeps the info in Info, which
    /// GetDatabaseList later clones.
    /// </summary>
    public SybaseAseDatabase(ConnInfo info) : this(new SybaseAseServer(info), info.Database)
    {
        Info = info;
    }

    /// <summary>
    /// Registers the database and column factories under EngineType.SybaseAse; it must run before
    /// the generic code can create this engine's objects. Indexer assignment overwrites any earlier
    /// entry, so calling it twice is harmless.
    /// </summary>
    public static void Creator()
    {
        IDatabase.creators[EngineType.SybaseAse] = (info) => new SybaseAseDatabase(info);
        TableColumn.Creator[EngineType.SybaseAse] = (engine, name) => new SybaseAseColumn(name, engine);
    }

    #endregion

    #region Public Properties

    /// <summary>
    /// Tells callers that GetApproximateTableSizesAsync can size every table in one query, not just
    /// selected ones.
    /// </summary>
    public override ApproximateTableSizesMode ApproximateTableSizesCapability => ApproximateTableSizesMode.AllTables;

    /// <summary>
    /// Casts the shared server connection, so it throws InvalidCastException if that connection is
    /// not an AseConnection.
    /// </summary>
    public AseConnection NativeConnection => (AseConnection)ParentServer.Connection.DbConnection;

    #endregion Public Properties

    #region Public Methods

    public override void Connect()
    {
        // Tunnel must be up before ADO.NET dials the host
        ReopenSshTunnel();
        // If selecting the database or opening fails, the tunnel opened just above is closed and
        // the original exception is rethrown unchanged, so no tunnel is left dangling.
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

        // The version is read only after Open succeeds, because the server reports it during the
        // login.
        ParentServer.Version = NativeConnection.ServerVersion;

        // Splits the dotted version string: for "16.0.3" the minor version becomes 0 and the build
        // 3. Convert.ToInt32 throws FormatException if a token is not numeric.
        var tokens = ParentServer.Version.SplitSimple('.');
        if (tokens.Length >= 2)
            ParentServer.MinorVersion = Convert.ToInt32(tokens[1]);
        if (tokens.Length >= 3)
            ParentServer.BuildVersion = Convert.ToInt32(tokens[2]);
    }

    #endregion Public Methods

    #region IDatabaseListProvider Interface

    /// <summary>
    /// Lists databases from master's catalog, keeping only names that sort at or after 'master' in
    /// string order.
    /// </summary>
    public string DatabasesListSql => "SELECT name FROM master.dbo.sysdatabases WHERE name >= 'master' ORDER BY name";

    public virtual IDatabaseList GetDatabase(ConnInfo connInfo)
        => new SybaseAseDatabase(connInfo);

    /// <summary>
    /// Connects to master instead of the configured database, so the list can be read even when the
    /// target database does not exist.
    /// </summary>
    public Task<string[]> GetDatabaseList()
    {
        var newInfo = Info.Clone() with { Database = "master" };
        return IDatabaseList.GetDatabaseList(GetDatabase(newInfo));
    }

    #endregion

    #region Public Methods

    /// <summary>
    /// Connects on demand and always disconnects at the end, even if the database was already
    /// connected on entry.
    /// </summary>
    public override void DropDatabase()
    {
        if (!Connected)
            Connect();
        
        // Switches the session to master first, because a database that is the session's current
        // database cannot be dropped. The name is concatenated unquoted.
        ExecuteSql("use master", 30);
        ExecuteSql("drop database " + Name.Name, 30);

        if (Connected)
            Disconnect();
    }

    #endregion Public Methods

    #region Implementation

    public override string DefaultSchema => "dbo";

    /// <summary>
    /// Every row in sysusers becomes a schema; NOLOCK reads without waiting on other sessions'
    /// locks.
    /// </summary>
    public override void FetchSchemas()
    {
        ClearSchemas();
        
        using var rdr = GetReader("SELECT name FROM sysusers WITH (NOLOCK)", 30);
        while (rdr.Read())
        {
            string name = rdr["name"].ToString();
            AddSchema(name);
        }
    }

    /// <summary>
    /// Returns two statements joined by a semicolon: one creates the schema and the next grants it
    /// CREATE TABLE.
    /// </summary>
    public override string SchemaSql(string schema)
    {
        var aStr = Expanded(schema); 
        return "create schema authorization " + aStr + " default character set utf8;" + "grant create table to " + aStr;
    }

    /// <summary>
    /// table_catalog is used as the schema part of each name and may be null, which
    /// ToNullableString keeps as null.
    /// </summary>
    public override void FetchTables(bool includeViews)
    {
        ClearTables();

        var tableTypes = includeViews 
            ? "'TABLE', 'VIEW'"
            : "'TABLE'";
        
        var sqlText =
            "SELECT table_catalog, table_name " +
            "  FROM INFORMATION_SCHEMA.TABLES " +
            " WHERE table_type IN (" + tableTypes + ")";

        using var rdr = GetReader(sqlText, 30);
        while (rdr.Read())
        {
            var schema = rdr["table_catalog"].ToNullableString();
            var table = rdr["table_name"].ToString();

            AddTable(new QualifiedName(schema, table));
        }
    }

    public override async Task<(bool Success, TableSizeInformation[] Sizes)> GetApproximateTableSizesAsync(QualifiedName[] tableNames)
    {
        // Servers older than major version 15 return Handled = false with an empty array, so the
        // caller must fall back to another sizing method.
        if (ParentServer.MajorVersion < 15)
            return (false, Array.Empty<TableSizeInformation>());
        
        // Bytes are used pages times the server page size, e.g. 1200 pages × 2048 = 2,457,600.
        // Restricting indid to 0 or 1 counts only the table's data rows, not its extra indexes.
        // GetTableFilterSql appends an optional "and" filter on t.name.
        var sqlText = $"""
                           select 
                                trim(u.name) + '.' + trim(t.name) as TableName, 
                                sum(s.used_pgs) * @@maxpagesize as SpaceUsedInBytes, 
                                max(s.row_count) as NumRecords
                             from
                                sysindexes s (nolock), 
                                sysobjects t (nolock), 
                                sysusers u (nolock)
                            where 
                                t.sysstat & 7 in (3,7) 
                              and u.uid = t.uid
                              {(GetTableFilterSql(tableNames, "t.name") is { } tableFilter ? "and " + tableFilter : "")}  
                              and s.id = t.id
                              and s.indid in (0, 1)
                            group by TableName
                       """;

        var tables = new List<TableSizeInformation>();
        
        
        // The reader is disposed by hand in both the success and the failure path, and any
        // exception is saved until after disposal.
        Exception? exc = null;
        var rdr = GetDbReader(sqlText, 30);
        
        try
        {
            while (await rdr.ReadAsync())
            {
                var fullName = rdr["TableName"].ToString();
                var dot = fullName.IndexOf('.');
                string schemaName = fullName.Substring(0, dot), tableName = fullName.Substring(dot + 1);
                long bytes = rdr["SpaceUsedInBytes"].ToLong(), rows = rdr["NumRecords"].ToLong();
                var tableId = QualifiedName.ParsedCaseSensitivity(new QualifiedName(schemaName, tableName), NameComparisonMode);

                tables.Add(new TableSizeInformation
                {
                    Name = tableId,
                    Bytes = bytes,
                    RecordCount = rows
                });
            }
        }
        catch (Exception e)
        {
            exc = e;
        }
        
        if (rdr is not null)
            await rdr.DisposeAsync();
        
        // ExceptionDispatchInfo rethrows the saved exception with its original stack trace, which
        // a plain throw of exc would lose.
        if (exc is not null)
            ExceptionDispatchInfo.Capture(exc).Throw();
        
        return (true, tables.ToArray());
    }

    public override Table NewTable(QualifiedName name)
    {
        return new SybaseAseTable(name, this);
    }

    public override string DropTableDdl(QualifiedName tableName)
    {
        // Appends "cascade" to the DROP TABLE statement.
        return "drop table " + Expanded(tableName) + " cascade";
    }

    #region Columns

    public override void FetchSingleTableColumns(Table table, bool includeViews)
    {
        table.ClearColumns();
        
        var whereText = GetColumnFetchWhereText(includeViews, table.Name);
        using var rdr = GetReader(whereText, 30);
        while (rdr.Read())
            DefineColumn(rdr, table);
    }
    
    /// <summary>
    /// Includes views. Rows for tables missing from Tables give FindTable a null result, and
    /// DefineColumn ignores them.
    /// </summary>
    public override void FetchAllTableColumnsAtOnce()
    {
        Tables.ForEach(a => a.ClearColumns());
        
        var whereText = GetColumnFetchWhereText(true, null);
        using var rdr = GetReader(whereText, 30);
        while (rdr.Read())
        {
            var schemaName = rdr["TABLE_CATALOG"].ToString();
            var tableName = rdr["TABLE_NAME"].ToString();
            var table = FindTable(schemaName, tableName);

            DefineColumn(rdr, table);
        }
    }

    /// <summary>
    /// Despite its name, returns the complete SELECT. PRECISION uses the numeric precision when it
    /// is nonzero and otherwise the character length, so varchar(40) yields 40. The filter is added
    /// only when a table name is passed.
    /// </summary>
    private string GetColumnFetchWhereText(bool includeViews, QualifiedName filterSchemaTable)
    {
        return $"""
                    SELECT
                        c.TABLE_CATALOG, 
                        c.TABLE_NAME, 
                        c.COLUMN_NAME, 
                        c.DATA_TYPE AS USER_TYPE_NAME, 
                        c.DATA_TYPE AS TYPE_NAME,
                        c.NUMERIC_PRECISION AS NumericPrecision,
                        c.CHARACTER_MAXIMUM_LENGTH AS CHAR_LENGTH,
                        sc.status,
                        CASE when c.NUMERIC_PRECISION = 0 THEN c.CHARACTER_MAXIMUM_LENGTH ELSE c.NUMERIC_PRECISION END AS PRECISION,
                        c.NUMERIC_SCALE, 
                        c.IS_NULLABLE, 
                        sm.text AS DEFAULTVALUE,
                        c.ORDINAL_POSITION 
                     FROM
                        INFORMATION_SCHEMA.COLUMNS c
                        INNER JOIN INFORMATION_SCHEMA.TABLES t ON t.TABLE_NAME = c.TABLE_NAME
                        LEFT JOIN sysobjects so ON c.COLUMN_DEFAULT = so.name
                        LEFT OUTER JOIN syscomments sm ON sm.id = so.id
                        LEFT OUTER JOIN sysproperties sp ON sp.id = so.id 
                        INNER JOIN syscolumns sc ON sc.name = c.COLUMN_NAME
                    WHERE 1 = 1
                      AND t.TABLE_TYPE IN ({(includeViews ? "'TABLE', 'VIEW'" : "'TABLE'")})
                      {(filterSchemaTable == null ? "" : "and " + filterSchemaTable.SqlCondition(Engine, "TABLE_CATALOG", "TABLE_NAME"))}
                    ORDER BY 
                        c.TABLE_NAME, c.ORDINAL_POSITION 
                    """;
    }

    /// <summary>
    /// A null table means the row belongs to a table that is not tracked, so it is skipped.
    /// </summary>
    protected void DefineColumn(IDataReader rdr, Table? table)
    {
        if (table is null)
            return;

        // Reset nameless constraints that are a part of this column
        table.Columns.ForEach(a => a.ClearConstraints());

        var name = rdr["COLUMN_NAME"].ToString();
        var status = rdr["status"].ToInteger();
        
        var length = rdr["PRECISION"].ToInteger();
        var userTypeName = rdr["user_type_name"].ToNullableString();
        var typeName = rdr["TYPE_NAME"].ToString();
        int? baseLength = rdr["NumericPrecision"].ToNullableInteger();
        int? charLength = rdr["CHAR_LENGTH"].ToNullableInteger();
        int? scale = rdr["NUMERIC_SCALE"].ToNullableInteger();
        var defaultText = rdr["DEFAULTVALUE"].ToString();

        var column = table.AddColumn(name);
        // Bit 8 clear in syscolumns.status means NOT NULL, and bit 0x80 marks an identity column.
        // Status 0x88 gives a nullable identity column; status 0 gives NOT NULL and not
        // incrementing.
        column.NotNull = (status & 8) == 0;
        column.Incrementing = (status & 0x80) == 0x80;
        
        // The type must be parsed first, because ParseDefaultValueText interprets the default
        // according to column.DataType.ColumnType.
        PickColumnDataType();
        column.Default = ParseDefaultValueText();

        void PickColumnDataType()
        {
            // When the reported precision exceeds 100, the base system type behind the user type
            // is looked up; the user type name has its quotes doubled before it is embedded in the
            // literal.
            var fDataType = length > 100
                ? ExecuteScalar("SELECT b.name FROM systypes u, systypes b WHERE u.name = '" + userTypeName?.Replace("'", "''") + "' AND b.type = u.type AND b.usertype < 100", 30).ToString()
                : typeName;
            var originalDataType = fDataType;
            // Collapses names ending in " identity" to the bare word "identity", so ParseTypeName
            // receives a single token.
            if (fDataType.EndsWithSimple(" identity"))
                fDataType = "identity";

            column.ParseTypeName(fDataType);

            // This figures out what to do when the type_name tells us nothing
            if (column.DataType.ColumnType == ColumnType.Unknown && fDataType.EndsWithSimple("(255)"))
                column.ParseTypeName(fDataType.RemoveLast(5));

            // A missing scale is stored as -1.
            column.DataType.Scale = scale ?? -1;
            
            // FLOAT precision follows the storage size: 4 bytes gives 24, anything else gives 53.
            // Otherwise the character length wins over the numeric precision, and -1 is used when
            // both are null.
            column.DataType.Precision = originalDataType switch
            {
                "FLOAT" => baseLength == 4 ? 24 : 53,
                " identity" => 30,
                "(255)" => 255,
                _ => charLength ?? baseLength ?? -1
            };
        }

        IDefaultValue ParseDefaultValueText()
        {
            // Strips the 7-character DEFAULT keyword and keeps only the first line, so "DEFAULT
            // getdate()\nx" becomes "getdate()".
            if (defaultText.StartsWithSimple("DEFAULT"))
            {
                defaultText = defaultText.Substring(7).Trim();
                var end = defaultText.IndexOfSimple("\n");
                if (end >= 0)
                    defaultText = defaultText.Substring(0, end);
            }

            return Engine.ParseDefaultValue(defaultText, column.DataType.ColumnType);
        }
    }
    
    #endregion Columns

    #region Indexes

    public override void FetchSingleTableIndexes(Table table)
    {
        table.ClearIndexes();
        var whereText = GetColumnIndexesWhere(table.Name);
        using var rdr = GetReader(whereText, 30);
        while (rdr.Read())
            DefineIndex(rdr, table);
    }

    /// <summary>
    /// Same pattern as the column fetch: clears every table's indexes, runs one unfiltered query,
    /// and routes each row to its table, ignoring unknown tables.
    /// </summary>
    public override void FetchAllIndexesAtOnce()
    {
        Tables.ForEach(a => a.ClearIndexes());
        
        var whereText = GetColumnIndexesWhere(null);
        using var rdr = GetReader(whereText, 30);
        while (rdr.Read())
        {
            var schemaName = rdr["TABLE_CATALOG"].ToString();
            var tableName = rdr["TABLE_NAME"].ToString();
            var table = FindTable(schemaName, tableName);
            
            DefineIndex(rdr, table);
        }
    }

    private string GetColumnIndexesWhere(QualifiedName filterSchemaTable)
    {
        return $"""
                    select 
                        CATALOG_NAME as TABLE_CATALOG,
                        TABLE_NAME as TABLE_NAME,
                        i.index_name,
                        object_type,
                        CONSTRAINT_TYPE, 
                        INDEX_TYPE, 
                        COLUMN_COUNT
                     from 
                        INFORMATION_SCHEMA.TABLE_CONSTRAINTS tc
                     JOIN
                        INFORMATION_SCHEMA.TABLES t ON tc.TABLE_NAME = t.TABLE_NAME
                     left JOIN
                        SYS.IQ_INDEX i ON tc.MAIN_INDEX_ID = i.INDEX_ID
                     JOIN
                         SYS.IQ_TABLE st ON t.TABLE_NAME = st.TABLE_NAME
                    where 
                        1 = 1 
                        {(filterSchemaTable == null ? "" : "and " + filterSchemaTable.SqlCondition(Engine, "TABLE_CATALOG", "TABLE_NAME"))}
                        AND t.TABLE_TYPE IN ('TABLE', 'VIEW') 
                    order by 
                        CATALOG_NAME,
                        TABLE_NAME;
                    """;
    }
    
    /// <summary>
    /// Static because it touches only the row and the given table; null tables are ignored like in
    /// DefineColumn.
    /// </summary>
    private static void DefineIndex(IDataRecord rdr, Table? table)
    {
        if (table is null)
            return;
        
        var status = rdr["status"].ToInteger();
        int num;
        var indName = rdr["index_name"].ToString();
        var indType = GetIndexType(status);

        // Assure an unique index name
        indName = $"{(indType == IndexType.Primary ? "__PK_" : "__IX_")}_{table.Name.Parent}_{table.Name.Name}_{indName}";
        
        // GetOrAddIndex reuses an existing index, so repeated rows with one name add columns to a
        // single index.
        Meta.Model.Index ind = table.GetOrAddIndex(indName);
        ind.Type = indType;

        // Reads up to 15 key columns in order and stops at the first empty one.
        for (num = 1; num <= 15; num++)
        {
            string colName = rdr["key_" + num].ToNullableString();
            if (!colName.HasContent())
                break;

            ind.AddColumn(colName);
        }
    }

    /// <summary>
    /// Primary keys are dropped with ALTER TABLE DROP PRIMARY KEY; every other index uses the base
    /// DDL.
    /// </summary>
    public override string DropIndexDdl(Meta.Model.Index index)
    {
        if (!index.IsPrimary)
            return base.DropIndexDdl(index);

        return "ALTER TABLE " + Expanded(index.TableName) + " DROP PRIMARY KEY";
    }

    #endregion Indexes

    #region Constraints

    public override void FetchSingleTableConstraints(Table table)
    {
        table.ClearConstraints();
        var whereText = GetForeignKeyFetchWhere(table.Name);
        using var rdr = GetReader(whereText, 30);
        while (rdr.Read())
            DefineConstraint(rdr, table);
    }

    /// <summary>
    /// Clears every table's constraints before the single query, then attaches each row to its
    /// table through FindTable.
    /// </summary>
    public override void FetchAllConstraintsAtOnce()
    {
        Tables.ForEach(a => a.ClearConstraints());
        
        var whereText = GetForeignKeyFetchWhere(null);
        using var rdr = GetReader(whereText, 30);
        while (rdr.Read())
        {
            var schemaName = rdr["TABLE_CATALOG"].ToString();
            var tableName = rdr["TABLE_NAME"].ToString();
            var table = FindTable(schemaName, tableName);
            
            DefineConstraint(rdr, table);
        }
    }

    /// <summary>
    /// Builds the full foreign-key SELECT. The filter, when given, supplies the WHERE keyword
    /// itself, since the query has no WHERE of its own.
    /// </summary>
    private string GetForeignKeyFetchWhere(QualifiedName filterSchemaTable)
    {
        return $"""
                select 
                      ss.TABLE_CATALOG,
                      so.TABLE_NAME,
                      ro.index_name, 
                      sk.TABLE_CATALOG as referenced_owner,
                      sk.TABLE_NAME as referenced_table
                  from 
                      INFORMATION_SCHEMA.TABLES so
                        JOIN SYS.IQ_INDEX si ON so.TABLE_NAME = si.INDEX_NAME
                        JOIN SYS.IQ_FOREIGN_KEY sk
                  left join 
                      SYS.IQ_COLUMN c ON si.COLUMN_ID = c.COLUMN_ID
                {(filterSchemaTable == null ? "" : "where " + filterSchemaTable.SqlCondition(Engine, "so.TABLE_CATALOG", "so.TABLE_NAME"))}
                """;
    }

    private static void DefineConstraint(IDataRecord rdr, Table? table)
    {
        // For Sybase we return the table that the foreign key refers to because we can always pick up who our parent is.
        
        if (table is null) 
            return;
        
        int num;
        string? key;
        Meta.Model.Constraint? cons;

        var conName = rdr["index_name"].ToString();
        var refSchema = rdr["referenced_owner"].ToNullableString();
        var refTable = rdr["referenced_table"].ToString();

        // Each row creates its own constraint named by index_name, typed as a foreign key pointing
        // at the referenced owner and table.
        cons = table.AddConstraint(conName);
        cons.Type = ConstraintType.ForeignKey;
        cons.ForeignTableName = new QualifiedName(refSchema, refTable);
        
        // Pairs key_n with COLUMN_n for n from 1 to 4, skipping empty keys instead of stopping at
        // them as the index loop does.
        for (num = 1; num <= 4; num++)
        {
            key = rdr["key_" + num].ToNullableString();
            if (key.HasContent())
            {
                string localKey = rdr["COLUMN_" + num].ToString();
                cons.AddFkColumn(key, localKey);
            }
        }
    }

    /// <summary>
    /// Passes a timeout of 0, unlike the other fetches, which pass 30. Names come from a counter
    /// that runs across all rows rather than per table: two keys on dbo.orders and then one on
    /// dbo.items give BEJ_DBO_ORDERS_1, BEJ_DBO_ORDERS_2 and BEJ_DBO_ITEMS_3.
    /// </summary>
    public override TableFkInfo[] FetchAllForeignKeys()
    {
        FkInfos.Clear();
        
        var whereText = GetForeignKeyFetchWhere(null);
        using var rdr = GetReader(whereText, 0);
        int num = 1;
        while (rdr.Read())
        {
            var schemaName = rdr["TABLE_CATALOG"].ToString();
            var tableName = rdr["TABLE_NAME"].ToString();
            var refSchemaName = rdr["referenced_owner"].ToString();
            var refTableName = rdr["referenced_table"].ToString();

            var id = new QualifiedName(schemaName, tableName);
            var foreignTableId = new QualifiedName(refSchemaName, refTableName);
            var foreignKeyConstraintId = new QualifiedName(MakeFkName(id, num), NameComparisonMode);
                
            FkInfos.Add(new TableFkInfo
            {
                ConstraintName = foreignKeyConstraintId,
                TableName = id,
                ForeignTableName = foreignTableId
            });
            ++num;
        }

        return FkInfos.ToArray();
    }
    
    private static string MakeFkName(QualifiedName tableName, int seqNo)
        => $"BEJ_{tableName.Parent.ToUpperInvariant()}_{tableName.Name.ToUpperInvariant()}_{seqNo}";

    #endregion Constraints
    
    #region Misc

    /// <summary>
    /// The adapter must be an AseDataAdapter, as returned by GetAdapter; any other type throws
    /// InvalidCastException.
    /// </summary>
    public override DbCommandBuilder GetCommandBuilder(DbDataAdapter adapter)
        => new AseCommandBuilder((AseDataAdapter)adapter);

    public override DbCommand GetCommand(string sql, int timeout = 30)
        => new AseCommand(sql, NativeConnection)
        {
            CommandTimeout = timeout
        };

    public override DbParameter GetParameter(CommandParameter parameter)
        => new AseParameter(parameter.Name, parameter.Value);

    /// <summary>
    /// Returns null when no column is an identity or sequence column, so nothing runs; otherwise
    /// identity_insert is switched on so explicit identity values can be inserted.
    /// </summary>
    public override string? SqlToRunBeforeLoad(QualifiedName tableName, IEnumerable<TableColumn> columns)
    {
        if (!AnyIncrementingColumns(columns))
            return null;
        
        return "set identity_insert " + Expanded(tableName) + " on";
    }

    /// <summary>
    /// Counterpart of SqlToRunBeforeLoad that switches identity_insert back off; it uses the same
    /// test, so the two statements always come as a pair.
    /// </summary>
    public override string? SqlToRunAfterLoad(QualifiedName tableName, IEnumerable<TableColumn> columns)
    {
        if (!AnyIncrementingColumns(columns))
            return null;
        
        return "set identity_insert " + Expanded(tableName) + " off";
    }
        
    protected static bool AnyIncrementingColumns(IEnumerable<TableColumn> columns)
        => columns.Any(a => a.Incrementing || a.IncrementingSequence);

    /// <summary>
    /// Only BINARY columns with a positive precision are changed: a shorter byte array is
    /// zero-padded to the full length, so 3 bytes with precision 8 become 8 bytes ending in five
    /// zeros. Longer arrays and non-array values such as DBNull pass through untouched.
    /// </summary>
    public override object GetValueSource(IDataReader reader, int fieldIndex, ColumnType columnType, int? precision = null)
    {
        object source = reader.GetValue(fieldIndex);
        switch (columnType)
        {
            case ColumnType.BINARY when precision > 0:
                if (source is byte[] b && b.Length < precision)
                {
                    Array.Resize(ref b, precision.Value);
                    return b;
                }

                break;
        }

        return source;
    }
    
    #endregion Misc

    #region Database Operation

    /// <summary>
    /// Identifiers are always compared case-sensitively; FetchAllForeignKeys and the size lookup
    /// pass this mode on.
    /// </summary>
    public override IdentifierComparisonMode NameComparisonMode => IdentifierComparisonMode.AlwaysSensitive;

    /// <summary>
    /// Runs on the shared native connection and returns the affected-row count from
    /// ExecuteNonQuery.
    /// </summary>
    public override int ExecuteSql(string sqlCommand, int timeout = 30)
    {
        AseCommand command = new(sqlCommand)
        {
            Connection = NativeConnection,
            CommandTimeout = timeout
        };
        
        return command.ExecuteNonQuery();
    }

    public override DbDataAdapter GetAdapter(string sql) => new AseDataAdapter(sql, NativeConnection);

    /// <summary>
    /// Always loads one row of values at a time, whatever the column types.
    /// </summary>
    public override LoadMode OptimalLoadMode(IEnumerable<ColumnDataType> dataTypes) => LoadMode.SingleRowValues;
    
    /// <summary>
    /// Maps the generic column type through MapToAseDbType, so unmapped types throw here.
    /// </summary>
    protected override DbParameter GetParameter(string name, ParameterDirection direction, ColumnType dataType, int size)
        => new AseParameter(name, MapToAseDbType(dataType), size) { Direction = direction };

    #endregion Database Operation

    #region Index Type

     /// <summary>
     /// The primary-key bit is checked before the unique bit, so status 0x0802 gives Primary and
     /// 0x0002 gives Unique.
     /// </summary>
     internal static IndexType GetIndexType(int status)
     {
         if ((status & 0x0800) != 0) // Is A Primary Key
             return Meta.Model.IndexType.Primary;
         
         if ((status & 2) != 0) // Is Unique
             return Meta.Model.IndexType.Unique;
        
         return Meta.Model.IndexType.Standard;
     }
    #endregion

    #endregion

    /// <summary>
    /// The switch has no default arm, so any ColumnType not listed, such as UNKNOWN, throws
    /// SwitchExpressionException. CHAR and the long text types all map to Text, GUID maps to
    /// VarChar, and FLOAT maps to the 4-byte Real.
    /// </summary>
    internal static AseDbType MapToAseDbType(ColumnType a) => a switch
    {
        // Sybase Types
        ColumnType.I1 => AseDbType.SmallInt,
        ColumnType.UI1 or ColumnType.I2 => AseDbType.SmallInt,
        ColumnType.UI2 or ColumnType.I3 or ColumnType.UI3 or ColumnType.I4 or ColumnType.YEAR => AseDbType.Integer,
        ColumnType.UI4 or ColumnType.I8 or ColumnType.UI8 => AseDbType.BigInt,
        ColumnType.FLOAT => AseDbType.Real,
        ColumnType.DOUBLE or ColumnType.TIMESPAN or ColumnType.INTERVAL => AseDbType.Double,
        ColumnType.DECIMAL => AseDbType.Decimal,
        ColumnType.MONEY_FRAC4 or ColumnType.MONEY_FRAC2 or ColumnType.SMALLMONEY_mssql => AseDbType.Money,
        ColumnType.DATE => AseDbType.Date,
        ColumnType.DATETIME or ColumnType.DATETIME2_mssql or ColumnType.SMALLDATETIME_mssql => AseDbType.DateTime,
        ColumnType.TIME => AseDbType.Time,
        ColumnType.TIMESTAMP or ColumnType.TIMESTAMP_BIN => AseDbType.DateTime,
        ColumnType.CHAR or ColumnType.VARCHARMAX_mssql or ColumnType.TEXT or ColumnType.NTEXT or ColumnType.XML or ColumnType.LONG_ora
            =>  AseDbType.Text,
        ColumnType.NCHAR  => AseDbType.NChar,
        ColumnType.VARCHAR or ColumnType.GUID or ColumnType.ROWID_ora or ColumnType.UROWID_ora
            => AseDbType.VarChar,
        ColumnType.NVARCHAR => AseDbType.NVarChar,
        ColumnType.BIT or ColumnType.BOOLEAN => AseDbType.Bit,
        ColumnType.BINARY or ColumnType.VARBINARY or ColumnType.IMAGE_mssql or ColumnType.BLOB or ColumnType.RAW_ora or ColumnType.LONG_RAW_ora
            => AseDbType.Binary
    };
}
