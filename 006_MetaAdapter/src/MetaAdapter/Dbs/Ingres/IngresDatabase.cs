/*
 * Adapts the tool's generic database model to Ingres. Creator registers factories so that the
 * Ingres engine type builds this class and IngresColumn. The Fetch methods then read Ingres
 * catalog tables through GetReader and fill the base class's schema, table, index, constraint and
 * info lists. Each Fetch method empties its target first, so calling it again replaces the
 * contents rather than adding to them. Commands, adapters and parameters are all bound to the
 * server's native Ingres connection and current transaction. Every value read for copying passes
 * through GetValueSource.
 */
using Meta.Interfaces;
using Meta;
using Meta.Model;
using Util;
using Util.Extensions;
using System.Data.Common;
using System.Runtime.CompilerServices;
using Meta.Extensions;
using System.Collections;
using System.Linq;
using System.Data;
using Ingres.Client;

namespace MetaAdapter.Dbs.Ingres;

public class IngresDatabase : Meta.Database, IDatabaseList
{
    public IngresDatabase(Meta.Server parentServer, string name) : base(parentServer, name) { }

    /// <summary>
    /// The chained constructor builds an IngresServer from the same info, and Info is set only
    /// after the base constructor has run.
    /// </summary>
    public IngresDatabase(ConnInfo info)
        : this(new IngresServer(info), info.Database) => Info = info;

    /// <summary>
    /// GetValueSource compares only the date part against this value, so any time of day on that
    /// date matches.
    /// </summary>
    static readonly DateTime MAX_DATE = new(9999, 12, 31);

    public static void Creator()
    {
        // Creator must run before an Ingres database or column is requested from these tables;
        // calling it again overwrites the same entries. The column lambda passes its second
        // argument first to IngresColumn.
        IDatabase.creators[EngineType.Ingres] = (a) => new IngresDatabase(a);
        TableColumn.Creator[EngineType.Ingres] = (a,b) => new IngresColumn(b, a);
    }

    /// <summary>
    /// The cast throws if the server's connection is not an IngresConnection.
    /// </summary>
    public IngresConnection NativeConnection => (IngresConnection)ParentServer.Connection.DbConnection;

    /// <summary>Opens the server's connection and takes the version it reports, as the other providers' adapters do.</summary>
    public override void Connect()
    {
        NativeConnection.Open();
        ParentServer.Version = NativeConnection.ServerVersion;
    }

    /// <summary>
    /// Zero or negative timeouts become 30 seconds; for example 0 gives 30 and 45 stays 45.
    /// </summary>
    static int AssignTimeout(int timeout) => timeout <= 0 ? 30 : timeout;

    public override void FetchSchemas()
    {
        ClearSchemas();
        // Clearing first means a repeated call replaces the schema list instead of appending
        // duplicates.
        using var dr = GetReader(SQL.FetchSchemas, 30);
        while (dr.Read())
            AddSchema(dr[Field.SCHEMA_NAME].ToString());
    }

    /// <summary>
    /// Both sides are upper-cased, so the schema match ignores case.
    /// </summary>
    public override string SchemaSql(string schema) => $$"""
        select schema_name=varchar(off.id)
        from iischema off
        where upper(off.id) = upper('{{Expanded(schema)}}')
        """;

    /// <summary>
    /// A name without a schema is treated as owned by the login user.
    /// </summary>
    public override string ObjectSchema(QualifiedName name) =>
        name.HasParent() ? name.Parent : Info.Username;

    public override string DropUDTDdl(QualifiedName udtName) => $$"""drop type "{{Expanded(udtName)}}";""";

    public override void FetchTables(bool includeViews)
    {
        ClearTables();
        using var dr = GetReader(SQL.FetchTables, 30);
        while (dr.Read())
            AddTable(new QualifiedName(dr[Field.TABLE_BASE_NAME].ToString().Trim(), dr[Field.TABLE_OWNER].ToString().Trim()));
    }

    public override Table NewTable(QualifiedName name) => new IngresTable(name, this);


    public override void FetchSingleTableColumns(Table table, bool includeViews)
    {
        TableColumn column;

        var sql = $"""
            select  
              off.column_name
             ,off.column_datatype column_type
             ,off.column_nulls
             ,off.column_width
             ,off.column_scale
             ,off.column_internal_size column_size
             ,off.column_default_val
             ,off.column_ingdbdefault
            from iicolumns off
            where off.table_name = {table.Name.SqlCondition(Engine, "off.table_owner", "off.table_name")}
            order by object_schema_name, object_name, column_name
            """;
        table.ClearColumns();
        using var dr = GetReader(sql, 30);
        while (dr.Read())
        {
            var columnName = dr[Field.COLUMN_NAME].ToString().Trim();
            column = table.AddColumn(columnName);
            // NotNull is true only when the catalog text is exactly "1"; any other value leaves
            // the column nullable.
            column.NotNull = dr[Field.COLUMN_NOT_NULLS].ToString().Trim() == "1";
            var columnTypeName = dr[Field.COLUMN_TYPE_NAME].ToString().Trim();
            if (columnTypeName.EqualsSimple("char"))
            {
                column.DataType.ColumnType = ColumnType.CHAR;
            }
            else if (columnTypeName.StartsWithSimple("char") && columnTypeName.Length > 4 && columnTypeName[4..].IsInteger())
            {
                column.DataType.ColumnType = ColumnType.CHAR;
            }
            else
            {
                // Type names not caught by the char checks go to ParseTypeName, which sets the
                // column's ColumnType.
                column.ParseTypeName(columnTypeName);
            }

            var width = Convert.ToInt32(dr[Field.COLUMN_WIDTH]);
            var scale = Convert.ToInt32(dr[Field.COLUMN_SCALE]);
            // Integer types come out of parsing as I4 and the width selects the real size; for
            // example width 2 gives I2 and width 8 gives I8, while an unexpected width such as 3
            // stays I4.
            if (column.DataType.ColumnType == ColumnType.I4)
                column.DataType.ColumnType = width switch
                {
                    1 => ColumnType.I1,
                    2 => ColumnType.I2,
                    4 => ColumnType.I4,
                    8 => ColumnType.I8,
                    _ => ColumnType.I4,
                };
            else
            {
                // e.g. decimals and doubles come with column width and scale (precision?)
                column.DataType.Precision = width;
                // Every non-integer type, text included, gets the catalog width and scale; a
                // decimal(10,2) column, for example, gets Precision 10 and Scale 2.
                column.DataType.Scale = scale;
            }
            if (dr[Field.COLUMN_HAS_DEFAULT].ToString() == Field.HAS_DEFAULT)
            {
                var defaultString = dr[Field.COLUMN_DEFAULT_VALUE].AsString().Trim();
                // Unquoted defaults are always parsed, but quoted ones only for text columns; so
                // 'abc' on a varchar is kept, while '5' on a numeric column is left unset.
                if (!defaultString.AsSpan().IsEnclosed('\'', '\'') || column.DataType.ColumnType.IsText())
                    column.Default = Engine.ParseDefaultValue(defaultString, column.DataType.ColumnType);
                // This check runs whether or not the default was parsed, so a sequence default
                // always marks the column as auto-incrementing.
                if (defaultString.StartsWithSimple("next value for "))
                {
                    column.Incrementing = true;
                    column.IncrementingSequence = true;
                }
            }
        }
    }

    public override void FetchSingleTableIndexes(Table table)
    {
        // Indexes are built in up to three passes: system-maintained index rows become the primary
        // key under a derived name, then all catalog indexes are added, and finally key columns
        // from iicolumns are used if no primary key has been found.
        table.ClearIndexes();
        // 1. Get Primary Key name
        var sql = $"""
            select 
              off.column_name
            from iiindexes off
            where off.base_name = {table.Name.SqlCondition(Engine, "off.base_owner", "off.base_name")}
              and off.system_maintained = 'Y'
            order by off.index_name, off.key_position
            """;


        using var drpk = GetReader(sql, 30);
        while (drpk.Read())
        {
            // The derived name is PK_ plus the snake-cased table name, then the snake-cased schema
            // if present, all upper-cased; it must match what PrimaryKeyName produces for
            // FetchAllIndexes.
            var indexName = "PK_" + table.Name.Name.ToSnakeCase();
            if (table.Name.HasParent())
                indexName = string.Concat(indexName, "_", table.Name.Parent.ToSnakeCase());
            indexName = indexName.ToUpperInvariant();
            // Find-or-add puts every row's column into one index, and the key_position ordering
            // keeps the column order.
            var index = table.FindIndex(indexName) ?? table.AddIndex(indexName);
            index.Type = IndexType.Primary;
            index.AddColumn(drpk[Field.COLUMN_NAME].ToString().Trim());
        }

        sql = $"""
            select 
              off.index_name
             ,off.column_name
             ,off.column_sort_order sort_direction
             ,off.is_unique
            from iiindexes off
            where off.base_name  = {table.Name.SqlCondition(Engine, "off.base_owner", "off.base_name")}
            order by off.index_name, off.key_position
            """;


        using var dr = GetReader(sql, 30);
        while (dr.Read())
        {
            var indexObjectName = dr[Field.INDEX_NAME].ToString().Trim();
            var index = table.FindIndex(indexObjectName) ?? table.AddIndex(indexObjectName);
            // Indexes already marked primary are skipped so that their columns are not added a
            // second time.
            if (index.IsPrimary) continue;
            // Because Ingres allow for user primary keys that are not unique constraint...
            if (dr[Field.INDEX_IS_UNIQUE].ToString() == Field.PK_IS_UNIQUE)
                index.Type = IndexType.Unique;
            var columnName = dr[Field.INDEX_COLUMN_NAME].ToString().Trim();
            // Only an exact match with Field.SORT_ORDER_ASC gives ascending; any other text, blank
            // included, gives descending.
            index.AddColumn(columnName, dr[Field.COLUMN_SORT_ORDER].ToString().Trim() == Field.SORT_ORDER_ASC ? Meta.Model.Index.IndexDirection.Ascending : Meta.Model.Index.IndexDirection.Descending);
        }

        // This fallback runs only when neither earlier pass produced a primary index, and it uses
        // columns with a positive key sequence.
        if (table.Indexes.Count(a => a.IsPrimary) == 0)
        {
            // 1. Get Primary Key name
            sql = $"""
                select  column_name
                 ,off.column_sort_order sort_direction
                from iicolumns off
                where off.table_name = {table.Name.SqlCondition(Engine, "off.table_owner", "off.table_name")}
                  and off.column_key_sequence > 0
                """;
            using var drpk2 = GetReader(sql, 30);
            while (drpk2.Read())
            {
                var pkIndexName = "PK_" + table.Name.Name.ToSnakeCase();
                if (table.Name.HasParent())
                    pkIndexName = string.Concat(pkIndexName, "_", table.Name.Parent.ToSnakeCase());
                pkIndexName = pkIndexName.ToUpperInvariant();
                var index = table.FindIndex(pkIndexName) ?? table.AddIndex(pkIndexName);
                index.Type = IndexType.Primary;
                var columnName = drpk2[Field.INDEX_COLUMN_NAME].ToString().Trim();
                index.AddColumn(columnName, drpk2[Field.COLUMN_SORT_ORDER].ToString().Trim() == Field.SORT_ORDER_ASC ? Meta.Model.Index.IndexDirection.Ascending : Meta.Model.Index.IndexDirection.Descending);
            }
        }
    }

    public override TableIndexInfo[] FetchAllIndexes()
    {
        const string sql = $"""
            select 
              index_name = max(off.index_name)
             ,base_name = max(off.base_name)
             ,base_owner = max(off.base_owner)
            from iiindexes off
            where off.system_maintained = 'Y'
            group by off.base_name, off.base_owner
            """;


        // The primary key entries come first: one row per table, named by PrimaryKeyName so they
        // match the index names built per table.
        IndexInfos.Clear();
        // A timeout of 0 is passed for this catalog-wide query.
        using var dr1 = GetReader(sql, 0);
        while (dr1.Read())
        {
            // The owner is only right-trimmed here, while the table name is fully trimmed.
            var tableName = new QualifiedName(dr1[Field.INDEX_BASE_NAME].ToString().Trim(), dr1[Field.INDEX_BASE_OWNER].ToString().TrimEnd());
            IndexInfos.Add(new TableIndexInfo
            {
                IndexName = PrimaryKeyName(tableName),
                TableName = tableName
            });
        }

        var sql2 = $"""
            select 
              index_name = max(off.index_name)
             ,tbl_owner = max(tbl_owner)
             ,tbl_name = max(tbl_name)
            from iiindexes off
            where off.is_unique <> 'N'
               and system_maintained = 'N'
            group by off.base_name, off.base_owner,off.is_unique
            """;

        // The second pass adds unique indexes that are not system-maintained, using their real
        // catalog names.
        using var dr = GetReader(sql2, 30);
        while (dr.Read())
        {
            IndexInfos.Add(new TableIndexInfo
            {
                IndexName = dr[Field.INDEX_NAME].ToString().Trim(),
                TableName = new QualifiedName(dr[Field.INDEX_BASE_NAME].ToString().Trim(), dr[Field.INDEX_BASE_OWNER].ToString().Trim())
            });
        }
        // The returned array is a snapshot; later calls clear and refill IndexInfos without
        // affecting it.
        return IndexInfos.ToArray();
    }

    /// <summary>
    /// For example, a table with a schema yields "PK_" + table + "_" + schema, snake-cased and
    /// upper-cased, and a table without a schema yields just "PK_" + table.
    /// </summary>
    private static string PrimaryKeyName(QualifiedName name) =>
        name.HasParent()
            ? ("PK_" + name.Name.ToSnakeCase() + "_" + name.Parent.ToSnakeCase()).ToUpperInvariant()
            : ("PK_" + name.Name.ToSnakeCase()).ToUpperInvariant();

    public override void FetchSingleTableConstraints(Table table)
    {
        var sql = $"""
            select 
             unique_base_name = object_name(i.unique_object_id)
            ,unique_base_schema_name = schema_name(i.unique_schema_id)
            ,constraint_name = object_name(f.constraint_object_id)
            ,constraint_schema_name = schema_name(f.constraint_schema_id)
            ,off.fk_column_name
            ,k.fk_sequence
            ,off.pk_column_name
            from iirel_idx f
            join iiindex_columns off
              on f.constraint_object_id = off.object_id
            where f.base_name = {table.Name.SqlCondition(Engine, "f.base_owner", "f.base_name")}
            order by constraint_name, object_schema_name, object_name, fk_sequence
            """;


        using var dr = GetReader(sql, 30);
        while (dr.Read())
        {
            var baseTableName = new QualifiedName(dr["unique_base_name"].ToString().Trim(), dr["unique_base_schema_name"].ToString().Trim());
            // Foreign keys whose referenced table is not in this database's table list are
            // skipped, so FetchTables has to run first.
            if (FindTable(baseTableName) == null)
                continue;
            var constraintName = dr["constraint_name"].ToString().Trim();
            // Rows are ordered by fk_sequence, so sequence 1 creates the constraint and later rows
            // look it up to append their column pairs.
            var constraint = Convert.ToInt32(dr["fk_sequence"]) == 1 ? table.AddConstraint(constraintName) : table.FindConstraint(constraintName);
            constraint.Type = ConstraintType.ForeignKey;
            constraint.ForeignTableName = baseTableName;
            // Each row pairs one referencing column with the referenced column at the same key
            // position.
            constraint.AddFkColumn(dr["fk_column_name"].ToString().Trim(), dr["pk_column_name"].ToString().Trim());
        }
    }

    public override TableFkInfo[] FetchAllForeignKeys()
    {
        // Cleared first so that a repeated call does not accumulate stale entries.
        FkInfos.Clear();

        using var dr = GetReader(SQL.FetchTableFks, 0);
        while (dr.Read())
        {
            var tableName = new QualifiedName(dr[Field.FK_TABLE_NAME].ToString().Trim(), dr[Field.FK_TABLE_OWNER].ToString().Trim());
            var foreignTableName = new QualifiedName(dr[Field.PK_TABLE_NAME].ToString().Trim(), dr[Field.PK_TABLE_OWNER].ToString().Trim());
            // The constraint name is built with the database's NameComparisonMode, so later
            // lookups compare it the same way as other names.
            var constraintName = new QualifiedName(dr[Field.FK_CONSTRAINT].ToString().Trim(), NameComparisonMode);
            FkInfos.Add(new TableFkInfo() { ConstraintName = constraintName, TableName = tableName, ForeignTableName = foreignTableName });
        }
        return FkInfos.ToArray();
    }

    /// <summary>
    /// Triggers are switched per table through ExecuteSql, so the statement is logged and a failure
    /// is rethrown.
    /// </summary>
    public override void DisableTableTriggers(QualifiedName tableName) => ExecuteSql($$"""alter table {{Expanded(tableName)}} set trigger=off;""");
    public override void EnableTableTriggers(QualifiedName tableName) => ExecuteSql($$"""alter table {{Expanded(tableName)}} set trigger=on;""");

    public override DbCommandBuilder GetCommandBuilder(DbDataAdapter adapter) => new IngresCommandBuilder((IngresDataAdapter)adapter);
    /// <summary>
    /// Every command joins the current transaction, which must be an IngresTransaction or null for
    /// the cast to succeed, and its timeout is normalised by AssignTimeout.
    /// </summary>
    public override DbCommand GetCommand(string sql, int timeout = 30) => new IngresCommand(sql, NativeConnection)
    {
        Transaction = (IngresTransaction)Transaction,
        CommandTimeout = AssignTimeout(timeout)
    };

    public override DbParameter GetParameter(CommandParameter parameter) => new IngresParameter(parameter.Name, parameter.Value);
    /// <summary>
    /// The typed overload maps the column type through ToDbType and keeps the given size and
    /// direction.
    /// </summary>
    protected override DbParameter GetParameter(string name, ParameterDirection direction, ColumnType dataType, int size) => new IngresParameter(name, ToDbType(dataType), size) { Direction = direction };

    /// <summary>
    /// Ingres parameters use a narrower set of DbTypes: booleans and bits go as Int16, decimals and
    /// money as Currency, intervals as Double, and UI2 is widened to Int32. Any type not listed
    /// throws SwitchExpressionException.
    /// </summary>
    private static DbType ToDbType(ColumnType dataType) => dataType switch
    {
        ColumnType.BINARY => DbType.Binary,
        ColumnType.BIT => DbType.Int16,// Not everything that its objects (bool) expects
        ColumnType.BLOB => DbType.Binary,
        ColumnType.BOOLEAN => DbType.Int16,
        ColumnType.CHAR => DbType.String,
        ColumnType.DATE => DbType.Date,
        ColumnType.DATETIME => DbType.Date,
        ColumnType.DATETIME2_mssql => DbType.Date,
        ColumnType.DECIMAL => DbType.Currency,
        ColumnType.DOUBLE => DbType.Double,
        ColumnType.TIMESPAN => DbType.Double,
        ColumnType.INTERVAL => DbType.Double,
        ColumnType.ENUM => DbType.String,
        ColumnType.FLOAT => DbType.Double,
        ColumnType.GUID => DbType.Guid,
        ColumnType.I1 => DbType.Int16,
        ColumnType.I2 => DbType.Int16,
        ColumnType.I3 => DbType.Int32,
        ColumnType.I4 => DbType.Int32,
        ColumnType.I8 => DbType.Int64,
        ColumnType.IMAGE_mssql => DbType.Binary,
        ColumnType.LONG_ora => DbType.String,
        ColumnType.LONG_RAW_ora => DbType.Binary,
        ColumnType.LONGBLOB_mysql => DbType.Binary,
        ColumnType.LONGTEXT_mysql => DbType.String,
        ColumnType.MEDIUMBLOB_mysql => DbType.Binary,
        ColumnType.MEDIUMTEXT_mysql => DbType.String,
        ColumnType.MONEY_FRAC2 => DbType.Currency,
        ColumnType.MONEY_FRAC4 => DbType.Currency,
        ColumnType.NCHAR => DbType.String,
        ColumnType.NTEXT => DbType.String,
        ColumnType.NVARCHAR => DbType.String,
        ColumnType.NVARCHARMAX_mssql => DbType.String,
        ColumnType.RAW_ora => DbType.Binary,
        ColumnType.ROWID_ora => DbType.String,
        ColumnType.UROWID_ora => DbType.String,
        ColumnType.SMALLDATETIME_mssql => DbType.Date,
        ColumnType.SMALLMONEY_mssql => DbType.Currency,
        ColumnType.TEXT => DbType.String,
        ColumnType.TIME => DbType.Date,
        ColumnType.TIMESTAMP => DbType.DateTime,
        ColumnType.TIMESTAMP_BIN => DbType.DateTime,
        ColumnType.TINYBLOB_mysql => DbType.Binary,
        ColumnType.TINYTEXT_mysql => DbType.String,
        ColumnType.UI1 => DbType.Int16,
        ColumnType.UI2 => DbType.Int32,
        ColumnType.UI3 => DbType.Int32,
        ColumnType.UI4 => DbType.Int32,
        ColumnType.UI8 => DbType.Int64,
        ColumnType.VARBINARY => DbType.Binary,
        ColumnType.VARBINARYMAX_mssql => DbType.Binary,
        ColumnType.VARCHAR => DbType.String,
        ColumnType.VARCHARMAX_mssql => DbType.String,
        ColumnType.XML => DbType.Xml,
        ColumnType.YEAR => DbType.Int32,
        _ => throw new SwitchExpressionException(dataType),
    };

    public string DatabasesListSql => "SELECT database_name FROM iidatabases";
    public virtual IDatabaseList GetDatabase(ConnInfo connInfo) => new IngresDatabase(connInfo);
    /// <summary>
    /// Listing works on a copy of Info aimed at the iidbdb database, so this instance's connection
    /// info is left unchanged.
    /// </summary>
    public Task<string[]> GetDatabaseList() => IDatabaseList.GetDatabaseList(GetDatabase(Info.Clone() with { Database = "iidbdb" }));

    public override object? GetValueSource(IDataReader reader, int fieldIndex, ColumnType columnType, int? precision = null)
    {
        var value = reader.GetValue(fieldIndex);

        // Only date-typed columns holding a DateTime on MAX_DATE's day become null; for example
        // 9999-12-31 23:59 gives null, while 9999-12-30 and DBNull pass through unchanged.
        return columnType.IsDate() && value is DateTime dateTime && dateTime.Date == MAX_DATE ? null : value;
    }

    string LoginName => ParentServer.Connection.ConnectionInfo.Username;
    /// <summary>
    /// For example, user "sa" on database "sales" gives "sa@sales".
    /// </summary>
    public override string BasicDescription => $"{LoginName}@{ParentServer.Connection.ConnectionInfo.Database}";

    public override int ExecuteSql(string sqlCommand, int timeout = 30)
    {
        // The timeout is normalised here and again inside GetCommand, which gives the same result.
        using var cmd = GetCommand(sqlCommand, AssignTimeout(timeout));
        try
        {
            // The statement is logged before it runs, so the log shows it even if execution fails.
            Logger.LogSql(sqlCommand);
            var exec = cmd.ExecuteNonQuery();
            return exec;
        }
        catch (Exception ex)
        {
            Logger.LogSqlError(sqlCommand, ex);
            // The error is logged and then rethrown with its original stack, so callers still see
            // the failure.
            throw;
        }
    }

    /// <summary>
    /// The adapter uses the same native connection as GetCommand.
    /// </summary>
    public override DbDataAdapter GetAdapter(string sql) => new IngresDataAdapter(sql, NativeConnection);

    public override LoadMode OptimalLoadMode(IEnumerable<ColumnDataType> dataTypes) =>
        dataTypes.Any(a => a.ColumnType == ColumnType.BLOB) ? LoadMode.SingleRowVarBinding : LoadMode.MultiRowValues;

    /// <summary>
    /// Ingres placeholders are positional, so every index gives "?" and parameters must be added in
    /// the order their placeholders appear.
    /// </summary>
    public override string ParameterPlaceholder(int index) => $"?";
}
