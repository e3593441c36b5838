/*
 * Reads an Advantage database's structure and data in one of two modes, chosen once from the
 * connection type. In client mode it queries the server's system views for tables, columns,
 * indexes and foreign keys. In directory mode it opens the .adt files on disk through AdtReader.
 * Every metadata fetch clears the target collections first and then fills them row by row. Tables
 * must be fetched first, because the all-at-once column, index and constraint readers attach rows
 * to tables by name through FindTable. Most fetch errors are logged and not rethrown, so a failed
 * read leaves partly filled metadata.
 */
using System;
using Advantage.Data.Provider;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading.Tasks;
using Meta;
using Meta.Interfaces;
using Meta.Model;
using MetaAdapter.Dbs.Advantage.NativeAdt;
using Util;
using Util.Extensions;

namespace MetaAdapter.Dbs.Advantage;

/// <summary>
/// Advantage Database Engine is also known as Advantage Database Server,
/// or just Advantage, or even just ADS.
/// </summary>
public class AdvantageDatabase : Database
{
    private readonly bool _isRelational;
    private readonly string _path;

    public AdvantageDatabase(Server parentServer, string name) : base(parentServer, name)
    {
    }

    /// <summary>
    /// The mode is fixed here: only the Client connection type is relational, and every later
    /// method branches on _isRelational. In directory mode the configured database string is the
    /// folder that holds the .adt files, and _path keeps it for building file paths.
    /// </summary>
    public AdvantageDatabase(ConnInfo info) : this(new AdvantageServer(info), info.Database)
    {
        Info = info;
        _isRelational = Info.AdvantageConnectionType == AdvantageConnectionType.Client;
        _path = Info.Database;
    }

    /// <summary>
    /// Registers this class as the creator for Advantage Database Server interface objects.
    /// </summary>
    public static void Creator()
    {
        // Both factories go into static dictionaries keyed by EngineType, so this must run before
        // any code asks those dictionaries for an Advantage database or column.
        IDatabase.creators[EngineType.Advantage] = (inInfo) => new AdvantageDatabase(inInfo);
        TableColumn.Creator[EngineType.Advantage] = (engine, name) => new AdvantageColumn(name, engine);
    }

    public override bool IsRelational => _isRelational;

    public override bool CanReadAllMetadataAtOnce => true;

    public override IdentifierComparisonMode NameComparisonMode => IdentifierComparisonMode.UppercasedInsensitive;

    private bool DirectIsConnected { get; set; }

    public AdsConnection? NativeConnection => (AdsConnection?)ParentServer.Connection.DbConnection;

    public override void Connect()
    {
        if (_isRelational)
        {
            // The tunnel is reopened before the connection opens, and the catch block closes it
            // again if any later step throws.
            ReopenSshTunnel();
            try
            {
                ParentServer.Connection.UseDatabase(Name.Name);
                ParentServer.Connection.DbConnection!.Open();
                // Keeps only the text before the first comma of the server version and removes
                // every "s." in it.
                ParentServer.Version = NativeConnection!.ServerVersion?.Split(',')[0].Replace("s.", string.Empty);
                // ShouldFixConnection stays false only while the SET statement runs, and the
                // finally block sets it back to true whether connecting succeeded or threw.
                ShouldFixConnection = false;
                ExecuteSqlSafe("SET ANSI_NULLS ON");
            }
            catch (Exception e)
            {
                Util.Helper.DebugLog(e);
                CloseSshTunnel();
                throw;
            }
            finally
            {
                ShouldFixConnection = true;
            }
        }
        else
        {
            // Check that the data directory exists
            var dataDir = ParentServer.Connection.ConnectionInfo.Database;
            // In directory mode, "connected" only means the folder exists. No file is opened until
            // a table is read.
            DirectIsConnected = Directory.Exists(dataDir);
            if (!DirectIsConnected)
            {
                // Target-typed new, so this throws a plain Exception naming the missing folder.
                throw new ($"{nameof(AdvantageDatabase)}: The directory '{dataDir}' does not exist.");
            }
        }
    }

    /// <summary>
    /// Client mode asks the provider for the live connection state. Directory mode returns the flag
    /// set by Connect and Disconnect.
    /// </summary>
    public override bool Connected => _isRelational 
        ? NativeConnection?.State == ConnectionState.Open 
        : DirectIsConnected;

    public override void Disconnect()
    {
        if (_isRelational)
        {
            NativeConnection?.Close();
        }
        else
        {
            DirectIsConnected = false;
        }
    }

    /// <summary>
    /// Get ADT file full path 
    /// </summary>
    /// <param name="name">Name of table</param>
    private string GetAdtPath(QualifiedName name) => Path.Combine(_path, name.Name) + ".adt";

    public override Table NewTable(QualifiedName name) => new AdvantageTable(name, this);

    public override void FetchTables(bool includeViews)
    {
        // Load general table properties first.
        ClearTables();
        // Any previous table list is already cleared, so a repeated fetch does not duplicate
        // tables.
        if (_isRelational)
        {
            // Specifically do not load Integrated Data Dictionary information yet.  The queries become
            // too slow on large data sets.
            using var reader = GetReader(
                "SELECT TABLE_NAME, REMARKS FROM INFORMATION_SCHEMA.TABLES"
            );
            while (reader.Read())
            {
                // This is a bug, the first field can be null for ADS
                if (reader[0] is DBNull)
                {
                    continue; // skip
                }

                QualifiedName tableName = new(reader["TABLE_NAME"].ToString()!, false);
                // Create the table.
                var table = AddTable(tableName);
                table.Comment = reader["REMARKS"].ToString();
            }
        }
        else
        {
            // Directory based
            var dir = new DirectoryInfo(_path);

            // For each ADT file found...
            foreach (FileInfo file in dir.GetFiles("*.adt"))
            {
                // If file has content...
                if (file.Length > 0)
                {
                    // Create the table.
                    AddTable(new QualifiedName(Path.GetFileNameWithoutExtension(file.Name), false));
                }
            }
        }
    }

    public override string TableCommentSql(QualifiedName tableName, string? comment)
    {
        return $"COMMENT ON TABLE {Expanded(tableName)} IS '{Escape(comment)}'";
    }

    public override Task<long> GetTableRecordCountAsync(
        QualifiedName name, 
        string? whereClause = null, 
        int timeout = 30)
    {
        if (_isRelational) return base.GetTableRecordCountAsync(name, whereClause, timeout);

        // The count comes from the file header on a thread-pool thread, and the whereClause and
        // timeout arguments play no part in directory mode.
        return Task.Run(ComputeRecordCount);

        long ComputeRecordCount() => AdtReader.GetRecordCount(GetAdtPath(name), Info.Charset);
    }

    public override void FetchSingleTableColumns(Table table, bool includeViews)
    {
        try
        {
            table.ClearColumns();

            if (_isRelational)
            {
                string sql = GetStatementToFetchColumnMetadata(table.Name);
                using var reader = GetReader(sql);
                while (reader.Read())
                {
                    ReadColumnMetadata(reader, table);
                }
            }
            else
            {
                // The reader opens the table's .adt file and is disposed at the end of the else
                // block. Each field's data type is copied with Clone() rather than shared with the
                // reader's field.
                using var reader = new AdtReader(GetAdtPath(table.Name), Info.Charset);
                foreach (var field in reader.GetFields())
                {
                    var column = table.AddColumn(field.FieldName);
                    column.DataType = field.DataType.Clone();
                }
            }
        }
        catch (Exception e)
        {
            Util.Helper.DebugLog(e);
        }
    }

    public override void FetchAllTableColumnsAtOnce()
    {
        try
        {
            // Columns of every table are cleared first, so tables with no rows in the result end
            // up with no columns.
            Tables.ForEach(x => x.ClearColumns());

            if (_isRelational)
            {
                string sql = GetStatementToFetchColumnMetadata();
                using var reader = GetReader(sql);
                while (reader.Read())
                {
                    string tableName = reader["table_name"].ToString()!;
                    // FindTable can return null for a row whose table was not loaded.
                    // ReadColumnMetadata then ignores that row.
                    var table = FindTable(tableName);
                    ReadColumnMetadata(reader, table);
                }
            }
            else
            {
                // Each table reads its own .adt file on its own reader in parallel, through the
                // one-argument overload that passes includeViews as false.
                Parallel.ForEach(Tables, FetchSingleTableColumns);
            }
        }
        catch (Exception e)
        {
            Util.Helper.DebugLog(e);
        }
    }

    private string GetStatementToFetchColumnMetadata(QualifiedName? tableName = null)
    {
        // A null table name interpolates as empty text, so no filter is added and the query covers
        // every table. Otherwise the escaped name is appended as an AND condition.
        var tableNameClause = tableName == null ? null : $" AND table_name = '{Escape(tableName.Name)}'";
        // The CASE expressions replace nulls with '_' or -1 and turn a length of 'N/A' into -1.
        // ReadColumnMetadata and SetDataType therefore receive a number or text in every row
        // instead of DBNull.
        return $"""
                SELECT column_name
                     , CASE WHEN "REMARKS" IS NULL THEN '_' ELSE "REMARKS" END "REMARKS"
                     , column_type
                     , CASE WHEN field_length_display IS NULL OR field_length_display = 'N/A' THEN -1 ELSE field_length_display END field_length_display
                     , CASE WHEN field_decimals IS NULL THEN -1 ELSE field_decimals END field_decimals
                     , CASE WHEN null_option IS NULL THEN -1 ELSE null_option END null_option
                FROM system.columns
                WHERE parent IS NOT NULL
                {tableNameClause}
                """;
    }

    private void ReadColumnMetadata(IDataRecord record, Table? table)
    {
        if (table == null) return;
        // Set before the try so the catch message can name the column, or show nothing if reading
        // the name itself failed.
        string columnName = null!;
        try
        {
            columnName = record["COLUMN_NAME"].ToString()!;
            var notNull = record["NULL_OPTION"].ToBoolean();
            var comment = record["REMARKS"].ToNullableString();

            // The cast relies on the column factory registered in Creator, which makes
            // AdvantageColumn instances for this engine.
            var newColumn = (AdvantageColumn)table.AddColumn(columnName);
            newColumn.NotNull = !notNull;
            newColumn.Comment = comment;
            SetDataType(ref record, ref newColumn);
        }
        catch (Exception e)
        {
            // A bad row is logged and skipped, so one column's failure does not stop the other
            // columns from loading.
            Util.Helper.DebugLog(nameof(ReadColumnMetadata), e, $"Failed to load settings for column [{columnName}] in table {table.Name}.");
        }
    }

    public override string ColumnCommentSql(QualifiedName tableName, string columnName, string? comment)
    {
        return $"COMMENT ON COLUMN {Expanded(tableName)}.{Expanded(columnName)} IS '{Escape(comment)}'";
    }

    public override void FetchSingleTableIndexes(Table table)
    {
        try
        {
            // Clear existing indexes.
            table.ClearIndexes();

            if (_isRelational)
            {
                // Specifically do not load Integrated Data Dictionary information yet.  The queries become
                // too slow on large data sets.

                string sql = GetStatementToFetchIndexMetadata(table.Name);
                using var reader = GetReader(sql);
                while (reader.Read())
                {
                    ReadIndexMetadata(reader, table);
                }
            }
            else
            {
                using var reader = new AdtReader(GetAdtPath(table.Name), Info.Charset);
                // The file only names indexed fields, so each field becomes its own one-column
                // index with a generated name. For example, a table ORDERS that already has two
                // indexes gets ORDERS_3 next.
                foreach (string indexedField in reader.IndexedFields)
                {
                    var index = table.AddIndex($"{table.Name}_{table.Indexes.Length + 1}");
                    index.AddColumn(indexedField);
                }
            }
        }
        catch (Exception wtf)
        {
            Util.Helper.DebugLog(wtf);
        }
    }

    public override void FetchAllIndexesAtOnce()
    {
        try
        {
            Tables.ForEach(x => x.ClearIndexes());
            if (_isRelational)
            {
                string sql = GetStatementToFetchIndexMetadata();
                using var reader = GetReader(sql);
                while (reader.Read())
                {
                    string tableName = reader["table_name"].ToString()!;
                    var table = FindTable(tableName);
                    ReadIndexMetadata(reader, table);
                }
            }
            else
            {
                // As with columns, each table opens its own .adt file in parallel.
                Parallel.ForEach(Tables, FetchSingleTableIndexes);
            }
        }
        catch (Exception e)
        {
            Util.Helper.DebugLog(e);
        }
    }

    private string GetStatementToFetchIndexMetadata(QualifiedName? tableName = null)
    {
        var tableNameClause = tableName == null ? null : $" AND table_name = '{Escape(tableName.Name)}'";
        return $"""
                SELECT
                  IndexName index_name,
                  INDEX_EXPRESSION,
                  FILTER_EXPRESSION,
                  INDEX_OPTIONS,
                  PRIMARY_KEY,
                  SYSTEM.INDEXES.parent table_name
                FROM SYSTEM.INDEXES,
                  SYSTEM.TABLES
                WHERE
                  SYSTEM.INDEXES.parent = SYSTEM.TABLES.NAME
                  {tableNameClause}
                """;
    }

    private static void ReadIndexMetadata(IDataRecord record, Table? table)
    {
        if (table == null) return;
        // Fields are read before the null check so a row without an index name is dropped before
        // any index is created.
        var indexName = record["index_name"].ToNullableString();
        var expression = record["INDEX_EXPRESSION"].ToNullableString();  // fields
        var options = record["INDEX_OPTIONS"].ToNullableInteger() ?? 0;
        var primary = record["PRIMARY_KEY"].ToNullableString();
        // Null check.
        if (indexName is null) return;

        // Create new index.
        var index = table.AddIndex(indexName);
        // By default sys.indexes won't explicitly indicate unique constraint on primary key in a meaningful way.
        if ((options & 1) != 0) index.Type = IndexType.Unique;

        // If Primary key says this index's name is primary then it's a primary key.
        if (primary is not null && primary.Trim().EqualsSimple(indexName.Trim()))
            index.Type = IndexType.Primary;

        if (!expression.HasContent()) return;

        // For each index column...
        foreach (string column in expression.SplitSimple(';'))
        {
            // Get clean column name.
            // User may have escaped with brackets or quotes, but Advantage prefers quotes for fields.
            var cleanColumn = Util.Helper.TrimWrapping(column, '"', '"').Trim();
            // If desc, remove trailing marker.
            if (cleanColumn.EndsWithSimple(" DESC") &&
                 (cleanColumn.StartsWithSimple("\"") || cleanColumn.StartsWithSimple("[")))
            {
                var source = cleanColumn;
                cleanColumn = source[1..(source.Length - 6)];
            }
            // Add column to index.
            index.AddColumn(cleanColumn);
        }
    }

    public override void FetchSingleTableConstraints(Table table)
    {
        // Clear existing constraints
        table.ClearConstraints();
        // Directory mode has no constraint metadata, so its tables are left with no constraints.
        if (!_isRelational) return;
        try
        {
            // Advantage formerly enforced relational constraints, but now this is held off
            // for performance reasons unless a user specifically requests them.
            string sql = GetStatementToFetchConstraintMetadata(table.Name);
            using var reader = GetReader(sql);
            while (reader.Read())
            {
                ReadConstraintMetadata(reader, table);
            }
        }
        catch (Exception fail)
        {
            Util.Helper.DebugLog(fail);
        }
    }

    public override void FetchAllConstraintsAtOnce()
    {
        // Clear constraints in each table.
        Tables.ForEach(table=>table.ClearConstraints());
        if (!_isRelational) return;
        try
        {
            string sql = GetStatementToFetchConstraintMetadata();
            using var reader = GetReader(sql);
            while (reader.Read())
            {
                string tableName = reader["table_name"].ToString()!;
                // Rows for tables that were not loaded give a null table and are ignored.
                var table = FindTable(tableName);
                ReadConstraintMetadata(reader, table);
            }
        }
        catch (Exception e)
        {
            Util.Helper.DebugLog(e);
        }
    }

    private string GetStatementToFetchConstraintMetadata(QualifiedName? tableName = null)
    {
        // A null table name adds no filter.
        var tableNameClause = tableName == null ? null : $" AND parent = '{Escape(tableName.Name)}'";
        return $"""
                SELECT
                  pk_replace,
                  parent table_name,
                  expression,
                  s_table foreign_table_name,
                  primary_key foreign_keys,
                  a_keys parent_keys
                FROM
                  sys.foreign_keys
                WHERE
                  type_desc = 'FOREIGN_KEY_CONSTRAINT' AND parent is not null
                  {tableNameClause}
                """;
    }

    private static void ReadConstraintMetadata(IDataRecord record, Table? table)
    {
        if (table == null) return;
        try
        {
            // Clear existing constraint columns.
            ((ReadOnlySpan<TableColumn>)table.Columns).ForEach(x => x.ClearConstraints());

            // 1. since it's relational we use fk columns not ADS foreign columns
            // Get data.
            string constraintName = record["pk_replace"].ToString()!;
            var foreignKeyName = record["foreign_keys"].ToString()!;  
            string? primaryKeyName = record["parent_keys"].ToString();
            string foreignTableName = record["foreign_table_name"].ToString()!;

            // Prepare constraint.
            var constraint = table.AddConstraint(constraintName);
            // Every row read here is a foreign key, because the query selects only
            // FOREIGN_KEY_CONSTRAINT rows.
            constraint.Type = ConstraintType.ForeignKey;
            // Set foreign table name.
            constraint.ForeignTableName = new(foreignTableName, false);

            // Foreign key is the index in *this* table.
            var foreignKey = table.FindIndex(foreignKeyName);
            var primaryKey = table.FindIndex(primaryKeyName); // Because of incorrect metadata returned by ADS, each constraint should have one primary index

            // If either index is null, throw exception.
            if (foreignKey == null) throw new($"{nameof(AdvantageDatabase)}.{nameof(ReadConstraintMetadata)}: Could not find foreign key index '{foreignKeyName}' referenced by {constraint.Name.Name}");
            if (primaryKey == null) throw new($"{nameof(AdvantageDatabase)}.{nameof(ReadConstraintMetadata)}: Error finding index '{primaryKeyName}' referenced by {constraint.Name.Name}");

            // If indices have mismatched number of columns, throw exception.
            if (foreignKey.ColumnCount != primaryKey.ColumnCount)
                throw new($"{nameof(AdvantageDatabase)}.{nameof(ReadConstraintMetadata)}: Indexes of constraint '{constraint.Name.Name}' have different column counts, so cannot be used in a foreign key constraint.");

            // Add foreign and primary keys in the order they appear in the index.
            for (int i = 0; i < foreignKey.ColumnCount; i++) constraint.AddFkColumn(foreignKey.ColumnNames[i], primaryKey.ColumnNames[i]);
        }
        catch (Exception e)
        {
            Util.Helper.DebugLog(e);
        }
    }
    
    public override DbCommandBuilder? GetCommandBuilder(DbDataAdapter adapter) =>
        throw new NotImplementedException("GetCommandBuilder is not implemented for Advantage");

    /// <summary>
    /// The command is bound to the provider connection, which is null in directory mode.
    /// </summary>
    public override DbCommand GetCommand(string sql, int timeout = 30) => new AdsCommand(sql, NativeConnection){ CommandTimeout = timeout };

    public override DbParameter GetParameter(CommandParameter parameter) => new AdsParameter(parameter.Name, parameter.Value);

    /// <summary>
    /// Advantage parameters are positional, so every index gets the same "?" marker.
    /// </summary>
    public override string ParameterPlaceholder(int index) => "?";

    protected override DbParameter GetParameter(
        string name, 
        ParameterDirection parameterDirection, 
        ColumnType dataType, 
        int size) =>
        throw new NotImplementedException();

    public override object GetValueSource(IDataReader reader, int fieldIndex, ColumnType columnType, int? precision = null)
    {
        try
        {
            // A value the provider cannot convert gives null instead of an exception. Other
            // exception types still propagate.
            return reader.GetValue(fieldIndex);
        }
        catch (InvalidCastException)
        {
            return null!;
        }
    }

    /// <summary>
    /// For example, server "host1" and database "DATA" give "host1/DATA". An empty or blank server
    /// gives just "DATA".
    /// </summary>
    public override string BasicDescription => !string.IsNullOrWhiteSpace(Info.Server) ? $"{Info.Server}/{Name.Name}" : Name.Name;

    public override LoadMode OptimalLoadMode(IEnumerable<ColumnDataType> dataTypes)
    {
        ColumnType[] unsupported = [ ColumnType.ARRAY, ColumnType.GEOMETRY ];
        // One ARRAY or GEOMETRY column is enough to pick MultiRowValues. For example, types I4 and
        // GEOMETRY give MultiRowValues, while I4 and TEXT give Bulk.
        return dataTypes.Select(x=>x.ColumnType).Intersect(unsupported).Any() ? LoadMode.MultiRowValues : LoadMode.Bulk;
    }

    public override IDataReader GetTableReader(
        QualifiedName tableName,
        IEnumerable<string> selectedColumnNames,
        IEnumerable<string> selectedColumnExpressions,
        string? whereClause = null,
        int timeout = 30)
    {
        if (!_isRelational)
        {
            // The ADT reader is handed to the wrapper and is not disposed here. Selected column
            // expressions and the where clause have no effect in directory mode.
            var sourceReader = new AdtReader(GetAdtPath(tableName), Info.Charset);
            // The wrapper exposes only the named columns from the file reader, in the order the
            // caller passed them.
            IDataReader reader = new ColumnSelectingReader(sourceReader, selectedColumnNames.ToArray());
            return reader;
        }

        return base.GetTableReader(tableName, 
            selectedColumnNames,
            selectedColumnExpressions ,
            whereClause, 
            timeout);
    }

    /// <summary>
    /// Used internally to execute a SQL command on the current connection.
    /// </summary>
    /// <param name="sqlCommand">Sql text to execute.</param>
    /// <param name="timeout">Seconds to wait for query execution. Default 30</param>
    /// <returns>The exact return value from the ADO.NET provider.</returns>
    public override int ExecuteSql(string sqlCommand, int timeout = 30)
    {
        // Runs on the provider connection, so it needs client mode and an open connection.
        using AdsCommand command = new(sqlCommand)
        {
            Connection = NativeConnection,
            CommandTimeout = timeout
        };
        return command.ExecuteNonQuery();
    }

    /// <summary>
    /// Returns the provider-specific DbDataAdapter object.  In this base class creates an AdsDataAdapter.
    /// </summary>
    public override DbDataAdapter? GetAdapter(string sql) => new AdsDataAdapter(sql, NativeConnection);

    /// <summary>
    /// Lets Parallel.ForEach take a one-argument method group for the column fetch.
    /// </summary>
    private void FetchSingleTableColumns(Table table) => FetchSingleTableColumns(table, false);

    private static void SetDataType(ref IDataRecord record, ref AdvantageColumn column)
    {
        // The CASE defaults in the column query reach here as -1, so precision and scale become -1
        // when the server had no value.
        int columnType = record["COLUMN_TYPE"].ToInteger();
        var precision = record["FIELD_LENGTH_DISPLAY"].ToNullableInteger();
        var scale = record["FIELD_DECIMALS"].ToNullableInteger();
        column.Incrementing = columnType == 15;  // AutoInc
        var dataType = column.DataType;
        // The mapped type, precision and scale are written into the column's existing DataType
        // object.
        dataType.ColumnType = MapColumnType(columnType);
        dataType.Precision = precision ?? -1;
        dataType.Scale = scale ?? -1;
    }

    internal static ColumnType MapColumnType(int columnType)
    {
        // Codes the switch does not list, such as 25 or anything above 28, map to
        // ColumnType.Unknown. Several codes share a target type, for example 4, 8, 20 and 23 all
        // map to VARCHAR.
        return columnType switch
               {
                   01 => ColumnType.BOOLEAN,                                         
                   02 => ColumnType.DECIMAL,                                             
                   03 => ColumnType.DATE,
                   04 => ColumnType.VARCHAR,    // char
                   05 => ColumnType.TEXT,
                   06 => ColumnType.BINARY,
                   07 => ColumnType.BLOB,
                   08 => ColumnType.VARCHAR,   // nullchar
                   09 => ColumnType.DATE,   // nulldate
                   10 => ColumnType.DOUBLE,
                   11 => ColumnType.I4,
                   12 => ColumnType.I2,
                   13 => ColumnType.TIME,
                   14 => ColumnType.TIMESTAMP,
                   15 => ColumnType.I4,  // AutoInc
                   16 => ColumnType.BINARY,
                   17 => ColumnType.DOUBLE,  // DoubleDouble
                   18 => ColumnType.MONEY_FRAC4,
                   19 => ColumnType.I8, // long
                   20 => ColumnType.VARCHAR,   // nullvarchar
                   21 => ColumnType.I4,  // nullinteger
                   22 => ColumnType.TIME, // NullTime
                   23 => ColumnType.VARCHAR,   // anonymous
                   24 => ColumnType.VARBINARY,
                   26 => ColumnType.NCHAR,
                   27 => ColumnType.NVARCHAR,
                   28 => ColumnType.NTEXT,
                   _  => ColumnType.Unknown
               };
    }
}
