/*
 * Reads the SQLBase catalog tables (SYSCAT.*) to fill the shared model with schemas, tables,
 * columns, primary keys, indexes and foreign keys. It also writes index, constraint and trigger
 * DDL, and hands out provider commands, adapters and parameters for running SQL and copying data.
 * Every catalog read goes through ProcessRecordsSafe with two callbacks: one resolves column
 * ordinals into local variables, and the other turns each row into model objects using those
 * ordinals. The native connection lives on the parent server's Conn, so when Reconnect swaps it
 * there, every later use of NativeConnection sees the new one.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Linq;
using Gupta.SQLBase.Data;
using Meta;
using Meta.Interfaces;
using Meta.Model;
using Util.Extensions;

using Constraint = Meta.Model.Constraint;
using Index = Meta.Model.Index;
namespace MetaAdapter.Dbs.GuptaSqlBase;

public class GuptaSqlBaseDatabase : Database
{
    public GuptaSqlBaseDatabase(Server parentServer, string name) : base(parentServer, name)
    {
    }

    public GuptaSqlBaseDatabase(ConnInfo info) : this(new GuptaSqlBaseServer(info), info.Database)
    {
        Info = info;
    }

    /// <summary>
    /// Registers this engine's factories in the shared static tables, so a ConnInfo or column of
    /// EngineType.GuptaSqlBase is built as a GuptaSqlBase object; it must run before those tables
    /// are consulted for this engine.
    /// </summary>
    public static void Creator()
    {
        IDatabase.creators[EngineType.GuptaSqlBase] = si => new GuptaSqlBaseDatabase(si);
        TableColumn.Creator[EngineType.GuptaSqlBase] = (se, col) => new GuptaSqlBaseColumn(col, se);
    }

    public override IdentifierComparisonMode NameComparisonMode =>
        IdentifierComparisonMode.UppercasedInsensitive;

    /// <summary>
    /// Reads through ParentServer.Connection on every access rather than caching, so a connection
    /// replaced by Reconnect is picked up at once.
    /// </summary>
    public SQLBaseConnection NativeConnection =>
        (SQLBaseConnection)ParentServer.Connection.DbConnection;

    /// <summary>
    /// Opens the connection, then takes the version from ServerVersion: the text before the first
    /// '-', trimmed, then its last space-separated word, so "X 9.1 - build 3" gives "9.1". A
    /// version that fails to parse is only logged, and the connection stays open.
    /// </summary>
    public override void Connect()
    {
        NativeConnection.Open();
        try
        {
            var a = NativeConnection.ServerVersion.Split('-')[0].Trim().Split(' ');
            ParentServer.Version = a[a.Length - 1];
        }
        catch (Exception e)
        {
            Util.Helper.DebugLog(e, null, "GuptaSqlBaseDatabase.cs:line 46");
        }
    }


    /// <summary>
    /// Closes and disposes the current connection if it is open, then stores a new one on the
    /// parent server's Conn and opens it. The new connection is built from Info with a 10 second
    /// connection timeout, so Info must hold the server and credentials.
    /// </summary>
    private void Reconnect()
    {
        if (NativeConnection.State == ConnectionState.Open)
        {
            NativeConnection.Close();
            NativeConnection.Dispose();
        }

        var connString = GuptaSqlBaseConn.BuildConnectionString(Info, 10);
        ParentServer.Connection.DbConnection = new SQLBaseConnection(connString);
        NativeConnection.Open();
    }

    /// <summary>
    /// Removes dots from the login name, so "a.b" searches for "ab". Returns the first listed
    /// schema that matches by EqualsSimple, or null when none does; with no Info, an empty name is
    /// searched for.
    /// </summary>
    public override string DefaultSchema
    {
        get
        {
            string userName = Info?.Username.Replace(".", string.Empty) ?? string.Empty;
            return SchemaNames.FirstOrDefault(s => s.EqualsSimple(userName));
        }
    }

    /// <summary>
    /// An explicit parent wins; otherwise the default schema is used, and when no schema matches
    /// the login, the raw username with any dots.
    /// </summary>
    public override string ObjectSchema(QualifiedName name)
    {
        return name.HasParent() ? name.Parent : DefaultSchema ?? Info.Username;
    }

    public override void FetchSchemas()
    {
        // Cleared first so a repeat fetch replaces the schema list instead of adding to it.
        ClearSchemas();
        var iSchemaName = -1;

        ProcessRecordsSafe("SELECT SCHEMANAME FROM CURRENT SCHEMA", r =>
        {
            var name = r[iSchemaName].ToString();
            AddSchema(name);
        }, r =>
        {
            iSchemaName = r.GetOrdinal("SCHEMANAME");
        });
    }

    public override string DropUDTDdl(QualifiedName udtName)
    {
        return "DROP TYPE " + Expanded(udtName) + ";";
    }

    public override void FetchTables(bool includeViews)
    {
        ClearTables();

        var iSchema = -1;
        var iName = -1;

        // Lists every table ordered by schema, then name; includeViews does not change the query.
        ProcessRecordsSafe("SELECT SCHEMANAME, TABLENAME FROM SYSCAT.TABLES ORDER BY 1, 2", r =>
        {
            var schemaName = r[iSchema].ToString();
            var name = r[iName].ToString();
            AddTable(new QualifiedName(schemaName, name));
        }, r =>
        {
            iSchema = r.GetOrdinal("SCHEMANAME");
            iName = r.GetOrdinal("TABLENAME");
        });
    }

    public override Table NewTable(QualifiedName name)
    {
        return new GuptaSqlBaseTable(name, this);
    }

    public override void FetchSingleTableColumns(Table table, bool includeViews)
    {
        table.ClearColumns();

        // One model column per catalog row in COLNO order, so model column order follows the
        // server's.
        var sql = $@"
SELECT COLNAME, COLUMNDEF, NULLS, LENGTH, SCALE, REMARKS
FROM SYSCAT.COLS
WHERE {table.Name.SqlCondition(Engine, "SCHEMANAME", "TABLENAME")}  
ORDER BY COLNO
";

        var iName = -1;
        var iColumnDef = -1;
        var iNulls = -1;
        var iLength = -1;
        var iScale = -1;
        var iRemarks = -1;

        ProcessRecordsSafe(sql, r =>
        {
            var name = r[iName].ToString();
            var columnDef = r[iColumnDef].ToString();
            var length = r[iLength].ToInteger();
            var scale = r[iScale].ToInteger();
            var nulls = r[iNulls].ToString();
            var comment = r[iRemarks].ToString();

            var column = table.AddColumn(name);
            // The type is parsed from COLUMNDEF first, then Precision and Scale are overwritten
            // with LENGTH and SCALE, so the catalog numbers take precedence over any parsed from
            // the text.
            column.ParseTypeName(columnDef);
            column.DataType.Precision = length;
            column.DataType.Scale = scale;
            // NotNull is true only when NULLS is "S"; any other value leaves the column nullable.
            column.NotNull = nulls.EqualsSimple("S");
            column.Comment = comment;
        }, r =>
        {
            iName = r.GetOrdinal("COLNAME");
            iColumnDef = r.GetOrdinal("COLUMNDEF");
            iLength = r.GetOrdinal("LENGTH");
            iScale = r.GetOrdinal("SCALE");
            iNulls = r.GetOrdinal("NULLS");
            iRemarks = r.GetOrdinal("REMARKS");
        });
    }

    /// <summary>
    /// No primary key name is read from the catalog, so one is made as "PK_" plus the table's
    /// identifier string; FetchAllIndexes uses the same rule, so both agree on the name.
    /// </summary>
    private static string PrimaryKeyName(QualifiedName tableName)
    {
        return "PK_" + tableName.ToIdentifierString();
    }

    public override void FetchSingleTableIndexes(Table table)
    {
        table.ClearIndexes();

        // Primary key columns come in COLSEQ order. Every row uses the same key name, so
        // GetOrAddPrimaryKey creates the key once and later rows append columns.
        const string pkSql = @"
SELECT CTABLE.COLNAME
FROM SYSCAT.TABCONST AS CONST, SYSCAT.KEYCOLUSE AS CTABLE
WHERE CONST.CONSTNAME = CTABLE.CONSTNAME AND CONST.TABSCHEMA = CTABLE.TABSCHEMA
AND TYPE = 'P' AND {0} ORDER BY CTABLE.COLSEQ;
";
        var sql = string.Format(pkSql, table.Name.SqlCondition(Engine, "CTABLE.TABSCHEMA", "CTABLE.TABNAME"));

        var iName = -1;

        ProcessRecordsSafe(sql, r =>
        {
            var name = r[iName].ToString();
            var pkName = PrimaryKeyName(table.Name);
            table.GetOrAddPrimaryKey(pkName).AddColumn(name);
        }, r =>
        {
            iName = r.GetOrdinal("COLNAME");
        });

        // One row per indexed column; with no ORDER BY, columns are added in the order the server
        // returns them.
        const string ixSql = @"
SELECT IX.INDNAME, IX.INDSCHEMA, IXCOL.COLNAME, IXCOL.COLORDER, IX.UNIQUERULE
FROM SYSCAT.INDEXES AS IX, SYSCAT.INDEXCOLUSE AS IXCOL
WHERE IX.INDSCHEMA = IXCOL.INDSCHEMA AND IX.INDNAME = IXCOL.INDNAME AND {0};
";

        sql = string.Format(ixSql,
            table.Name.SqlCondition(Engine, "IX.TABSCHEMA", "IX.TABNAME"));

        var iIdxName = -1;
        var iColName = -1;
        var iOrder = -1;
        var iUnique = -1;

        ProcessRecordsSafe(sql, r =>
        {
            var idxName = r[iIdxName].ToString();
            var colName = r[iColName].ToString();
            var unique = r[iUnique].ToString();
            var order = r[iOrder].ToString();

            // GetOrAddIndex groups rows with the same index name; UNIQUERULE "Y" marks the index
            // unique, and other values leave its type unchanged.
            var idx = table.GetOrAddIndex(idxName);
            if (unique.EqualsSimple("Y"))
            {
                idx.Type = IndexType.Unique;
            }

            // COLORDER "A" gives ascending; any other value, including empty, gives descending.
            var direction = order.EqualsSimple("A")
                ? Index.IndexDirection.Ascending
                : Index.IndexDirection.Descending;

            idx.AddColumn(colName, direction);
        }, r =>
        {
            iIdxName = r.GetOrdinal("INDNAME");
            iColName = r.GetOrdinal("COLNAME");
            iOrder = r.GetOrdinal("COLORDER");
            iUnique = r.GetOrdinal("UNIQUERULE");
        });
    }

    public override TableIndexInfo[] FetchAllIndexes()
    {
        // Rebuilds IndexInfos from scratch: one entry per table carrying the made-up primary key
        // name, then one per catalog index tied to its schema and table.
        IndexInfos.Clear();

        var iSchema = -1;
        var iName = -1;

        ProcessRecordsSafe("SELECT TABSCHEMA, TABNAME FROM SYSCAT.TABLES", r =>
        {
            var schema = r[iSchema].ToString();
            var name = r[iName].ToString();
            var oneName = new QualifiedName(schema, name);
            var indexInfo = new TableIndexInfo(oneName, PrimaryKeyName(oneName));
            IndexInfos.Add(indexInfo);
        }, r =>
        {
            iSchema = r.GetOrdinal("TABSCHEMA");
            iName = r.GetOrdinal("TABNAME");
        });

        var iIdxSchema = -1;
        var iIdxName = -1;
        var iIdxTable = -1;


        ProcessRecordsSafe("SELECT INDSCHEMA, INDNAME, TABNAME FROM SYSCAT.INDEXES", r =>
        {
            var schema = r[iIdxSchema].ToString();
            var name = r[iIdxName].ToString();
            var tableName = r[iIdxTable].ToString();
            var indexInfo = new TableIndexInfo(new QualifiedName(schema, tableName), name);
            IndexInfos.Add(indexInfo);
        }, r =>
        {
            iIdxSchema = r.GetOrdinal("INDSCHEMA");
            iIdxName = r.GetOrdinal("INDNAME");
            iIdxTable = r.GetOrdinal("TABNAME");
        });

        return IndexInfos.ToArray();
    }

    public override string IndexSql(QualifiedName tableName, string indexName,
        IndexColumn[] indexColumns, IndexType type, IndexSubType subType)
    {
        // Only the primary key and unique types get UNIQUE; for the others uq is null, which interpolates as
        // nothing. So index IX on table T with columns A and B becomes CREATE INDEX IX ON T (A,
        // B), with the names as Expanded writes them.
        var unique = type is IndexType.PrimaryKeyClustered or
            IndexType.PrimaryKeyNonClustered or IndexType.Unique;

        string uq = unique ? "UNIQUE " : null;
        return $"CREATE {uq}INDEX {Expanded(indexName)} ON {Expanded(tableName)}" +
               $" ({Expanded(indexColumns.Select(a => a.Name))});";
    }

    public override void FetchSingleTableConstraints(Table table)
    {
        table.ClearConstraints();

        // Reads only foreign keys (TYPE 'F'), one row per key column, ordered by key name and then
        // column position, so multi-column keys receive their column pairs in order.
        const string sql = @"
SELECT CONST.CONSTNAME, CONST.TYPE,
CONST.TABSCHEMA, CONST.TABNAME, FKTABLE.COLNAME,
FKEYCOL.REFTABSCHEMA, FKEYCOL.REFTABNAME, FKEYCOL.REFCOLNAME,
REFKEYNAME, DELETERULE FROM SYSCAT.TABCONST AS CONST
INNER JOIN SYSCAT.KEYCOLUSE AS FKTABLE ON
CONST.CONSTNAME = FKTABLE.CONSTNAME AND CONST.TABSCHEMA = FKTABLE.TABSCHEMA
INNER JOIN SYSCAT.REFERENCES AS FKEYCOL ON CONST.CONSTNAME = FKEYCOL.CONSTNAME
AND CONST.TABSCHEMA = FKEYCOL.TABSCHEMA
WHERE {0} AND CONST.TYPE = 'F' ORDER BY FKEYCOL.REFKEYNAME, FKEYCOL.COLSEQ;
";

        var scm = string.Format(sql, table.Name.SqlCondition(Engine, "CONST.TABSCHEMA", "CONST.TABNAME"));

        var iRefKeyName = -1;
        var iColNameLoc = -1;
        var iRefTableSchema = -1;
        var iRefTableName = -1;
        var iRefColName = -1;
        var iDeleteRule = -1;

        ProcessRecordsSafe(scm, r =>
        {
            var fkName = r[iRefKeyName].ToString();
            var fromCol = r[iColNameLoc].ToString();
            var refTableSchema = r[iRefTableSchema].ToString();
            var refTableName = r[iRefTableName].ToString();
            var refCol = r[iRefColName].ToString();
            var deleteRule = r[iDeleteRule].ToString().ToUpperInvariant();

            // SetTableForFetch must resolve the referenced table; if it cannot, the row is skipped
            // and no constraint is created or extended for it.
            Table refTable = null;
            if (!SetTableForFetch(new QualifiedName(refTableSchema, refTableName),
                    ref refTable, $"adding constraint {fkName}"))
            {
                return;
            }


            // Constraints are keyed by CONSTNAME, so the rows of one key accumulate on a single
            // constraint.
            var tableConst = table.GetOrAddConstraint(fkName);
            tableConst.Type = ConstraintType.ForeignKey;
            tableConst.ForeignTableName = new QualifiedName(refTableSchema, refTableName);

            // DELETERULE "C" maps to Cascade and "S" to SetNull; anything else keeps the
            // DeleteAction the constraint already has.
            tableConst.DeleteAction = deleteRule switch
            {
                "C" => ForeignKeyAction.Cascade,
                "S" => ForeignKeyAction.SetNull,
                _ => tableConst.DeleteAction
            };

            tableConst.AddFkColumn(fromCol, refCol);
        }, r =>
        {
            iRefKeyName = r.GetOrdinal("CONSTNAME");
            iColNameLoc = r.GetOrdinal("COLNAME");
            iRefTableSchema = r.GetOrdinal("REFTABSCHEMA");
            iRefTableName = r.GetOrdinal("REFTABNAME");
            iDeleteRule = r.GetOrdinal("DELETERULE");
            iRefColName = r.GetOrdinal("REFCOLNAME");
        });
    }

    public override TableFkInfo[] FetchAllForeignKeys()
    {
        // Same join as the per-table query without the table filter. FkInfos is cleared, then gets
        // one entry per result row, with the constraint named by CONSTNAME under this database's
        // comparison mode.
        FkInfos.Clear();

        var iFromSchema = -1;
        var iFromTable = -1;
        var iConstName = -1;
        var iRefSchema = -1;
        var iRefTable = -1;


        const string sql = @"
SELECT CONST.CONSTNAME, CONST.TYPE,
CONST.TABSCHEMA, CONST.TABNAME, FKTABLE.COLNAME,
FKEYCOL.REFTABSCHEMA, FKEYCOL.REFTABNAME, FKEYCOL.REFCOLNAME,
REFKEYNAME, DELETERULE FROM SYSCAT.TABCONST AS CONST
INNER JOIN SYSCAT.KEYCOLUSE AS FKTABLE ON
CONST.CONSTNAME = FKTABLE.CONSTNAME AND CONST.TABSCHEMA = FKTABLE.TABSCHEMA
INNER JOIN SYSCAT.REFERENCES AS FKEYCOL ON CONST.CONSTNAME = FKEYCOL.CONSTNAME
AND CONST.TABSCHEMA = FKEYCOL.TABSCHEMA
WHERE CONST.TYPE = 'F' ORDER BY FKEYCOL.REFKEYNAME, FKEYCOL.COLSEQ;
";

        ProcessRecordsSafe(sql, r =>
        {
            var fromSchema = r[iFromSchema].ToString();
            var fromTable = r[iFromTable].ToString();
            var constName = r[iConstName].ToString();
            var refSchema = r[iRefSchema].ToString();
            var refTable = r[iRefTable].ToString();

            var oneName = new QualifiedName(constName, NameComparisonMode);
            var twoName = new QualifiedName(fromSchema, fromTable);
            var threeName = new QualifiedName(refSchema, refTable);
            var fkInfo = new TableFkInfo(oneName, twoName, threeName);
            FkInfos.Add(fkInfo);
        }, r =>
        {
            iFromSchema = r.GetOrdinal("TABSCHEMA");
            iFromTable = r.GetOrdinal("TABNAME");
            iConstName = r.GetOrdinal("CONSTNAME");
            iRefSchema = r.GetOrdinal("REFTABSCHEMA");
            iRefTable = r.GetOrdinal("REFTABNAME");
        });

        return FkInfos.ToArray();
    }

    public override string DropTableConstraintDdl(QualifiedName tableName, Constraint constraint)
    {
        return $"ALTER TABLE {Expanded(tableName)} DROP CONSTRAINT {Expanded(constraint.Name.Name)};";
    }

    /// <summary>
    /// Triggers are switched with ALTER TABLE ... DISABLE/ENABLE TRIGGERS under a 30 second
    /// timeout; both go through ExecuteSql and so through the reconnect in GetCommand.
    /// </summary>
    public override void DisableTableTriggers(QualifiedName tableName)
    {
        ExecuteSql("ALTER TABLE " + Expanded(tableName) + " DISABLE TRIGGERS;", 30);
    }

    public override void EnableTableTriggers(QualifiedName tableName)
    {
        ExecuteSql("ALTER TABLE " + Expanded(tableName) + " ENABLE TRIGGERS;", 30);
    }

    /// <summary>
    /// Shown as user@database from the connection's ConnInfo, e.g. "u@db".
    /// </summary>
    public override string BasicDescription => $"{CurrentUserName}@{ParentServer.Connection.ConnectionInfo.Database}";

    private string CurrentUserName => ParentServer.Connection.ConnectionInfo.Username;

    /// <summary>
    /// The statement is logged before it runs and the provider's affected-row count is returned; on
    /// failure the SQL is logged with the error and the exception is rethrown unchanged.
    /// </summary>
    public override int ExecuteSql(string sqlCommand, int timeout = 30)
    {
        using var comm = GetCommand(sqlCommand, timeout);

        try
        {
            Logger.LogSql(sqlCommand);
            return comm.ExecuteNonQuery();
        }
        catch (Exception ex)
        {
            Logger.LogSqlError(sqlCommand, ex);
            throw;
        }
    }

    public override DbDataAdapter GetAdapter(string sql)
    {
        return new SQLBaseDataAdapter(sql, NativeConnection);
    }

    public override DbCommandBuilder GetCommandBuilder(DbDataAdapter adapter)
    {
        return new SQLBaseCommandBuilder((SQLBaseDataAdapter)adapter);
    }

    /// <summary>
    /// Calls Reconnect first, so every command runs on a freshly opened connection, and the
    /// previous connection is closed along with anything still reading from it. A timeout of zero
    /// or less leaves the provider's default in place.
    /// </summary>
    public override DbCommand GetCommand(string sql, int timeout = 30)
    {
        Reconnect();
        var comm = new SQLBaseCommand(sql, NativeConnection);
        if (timeout > 0)
        {
            comm.CommandTimeout = timeout;
        }

        return comm;
    }

    public override DbParameter GetParameter(CommandParameter parameter)
    {
        return new SQLBaseParameter(parameter.Name, parameter.Value);
    }

    /// <summary>
    /// No column type uses parameterized DML here, and OptimalLoadMode always picks
    /// SingleRowValues.
    /// </summary>
    public override bool UseParameterizedDml(ColumnType type)
    {
        return false;
    }

    /// <summary>
    /// The provider parameter gets its DbType from ToDbType, so a column type with no arm there
    /// throws here.
    /// </summary>
    protected override DbParameter GetParameter(string name, ParameterDirection direction,
        ColumnType dataType, int size)
    {
        var par = new SQLBaseParameter(name, ToDbType(dataType), size);
        par.Direction = direction;
        return par;
    }

    public override LoadMode OptimalLoadMode(IEnumerable<ColumnDataType> dataTypes)
    {
        return LoadMode.SingleRowValues;
    }

    /// <summary>
    /// Maps model column types to provider DbTypes: bits and booleans become Int16, DECIMAL and
    /// money types become Currency, and DATE, TIME and DATETIME become Date. A type that matches no
    /// arm makes the switch expression throw SwitchExpressionException.
    /// </summary>
    private static DbType ToDbType(ColumnType type)
    {
        return type switch
        {
            ColumnType.UI1 or ColumnType.I1 or ColumnType.I2 => DbType.Int16,
            ColumnType.UI2 or ColumnType.I3 or ColumnType.UI3 or ColumnType.I4 or ColumnType.UI4 or
                ColumnType.YEAR => DbType.Int32,
            ColumnType.I8 or ColumnType.UI8 => DbType.Int64,
            ColumnType.FLOAT or ColumnType.DOUBLE or ColumnType.TIMESPAN or ColumnType.INTERVAL => DbType.Double,
            ColumnType.DECIMAL or ColumnType.MONEY_FRAC4 or ColumnType.MONEY_FRAC2 or
                ColumnType.SMALLMONEY_mssql => DbType.Currency,
            ColumnType.TIME or ColumnType.DATE or ColumnType.DATETIME or ColumnType.DATETIME2_mssql or
                ColumnType.SMALLDATETIME_mssql => DbType.Date,
            ColumnType.TIMESTAMP or ColumnType.TIMESTAMP_BIN => DbType.DateTime,
            ColumnType.CHAR or ColumnType.NCHAR or ColumnType.ROWID_ora or ColumnType.UROWID_ora => DbType.String,
            ColumnType.VARCHAR or ColumnType.ENUM or ColumnType.INTERVAL_YEAR_MONTH or
                ColumnType.INTERVAL_DAY_SECOND => DbType.String,
            ColumnType.NVARCHAR => DbType.String,
            ColumnType.BIT or ColumnType.BOOLEAN => DbType.Int16,
            ColumnType.BINARY or ColumnType.VARBINARY or ColumnType.VARBINARYMAX_mssql or ColumnType.IMAGE_mssql or
                ColumnType.BLOB or ColumnType.TINYBLOB_mysql or ColumnType.MEDIUMBLOB_mysql or
                ColumnType.LONGBLOB_mysql or ColumnType.RAW_ora or ColumnType.LONG_RAW_ora => DbType.Binary,
            ColumnType.VARCHARMAX_mssql or ColumnType.NVARCHARMAX_mssql or ColumnType.TEXT or
                ColumnType.TINYTEXT_mysql or ColumnType.MEDIUMTEXT_mysql or ColumnType.LONGTEXT_mysql or
                ColumnType.NTEXT or ColumnType.LONG_ora => DbType.String,
            ColumnType.GUID => DbType.Guid,
            ColumnType.XML => DbType.Xml
        };
    }
}
