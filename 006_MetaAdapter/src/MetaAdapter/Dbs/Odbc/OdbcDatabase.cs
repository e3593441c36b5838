/*
 * Adapts a generic ODBC connection to the program's database model. It reads schemas, tables,
 * views, columns and indexes through OdbcConnection.GetSchema and turns each catalog row into
 * model objects with the positional row readers. It also translates driver type codes into
 * ColumnType values. Adapters, commands and parameters are all built on the shared
 * NativeConnection owned by the parent server, and commands join the current Transaction. Connect
 * must run first, since it points the server connection at this database and opens it, and the
 * static Creator must be called once to register this class and OdbcColumn for EngineType.ODBC.
 */
using System.Collections.Frozen;
using System.Data;
using System.Data.Common;
using System.Data.Odbc;
using System.Text;
using Meta;
using Meta.Model;
using static Util.Extensions.ObjectExtensions;
using static Util.Extensions.StringExtensions;

namespace MetaAdapter.Dbs.Odbc;

public class OdbcDatabase(Server parentServer, string name) : Database(parentServer, name) {
    /// <summary>
    /// Builds its own OdbcServer from the connection info and uses the DSN as the database name, so
    /// Connect later passes the DSN to UseDatabase; Info is assigned only on this path, and
    /// BasicDescription and ShouldExpand read it.
    /// </summary>
    public OdbcDatabase(ConnInfo info) : this(new OdbcServer(info), info.OdbcDsn) {
        this.Info = info;
    }

    /// <summary>
    /// Registers factories in shared static tables keyed by EngineType.ODBC; it must run before any
    /// ODBC database or column is created through those tables, and calling it again overwrites the
    /// same entries.
    /// </summary>
    public static void Creator() {
        Meta.Interfaces.IDatabase.creators[EngineType.ODBC] = info => new OdbcDatabase(info);
        TableColumn.Creator[EngineType.ODBC] = (e, n) => new OdbcColumn(n, e);
    }

    public override ApproximateTableSizesMode ApproximateTableSizesCapability => ApproximateTableSizesMode.SingleTable;

    /// <summary>
    /// Adapters and commands share the server's single connection rather than opening their own.
    /// </summary>
    public override DbDataAdapter GetAdapter(string sql) => new OdbcDataAdapter(sql, this.NativeConnection);

    public override DbCommandBuilder GetCommandBuilder(DbDataAdapter adapter) =>
        new OdbcCommandBuilder((OdbcDataAdapter)adapter);

    /// <summary>
    /// The cast lets a null Transaction through, so commands run outside a transaction when none is
    /// active.
    /// </summary>
    public override DbCommand GetCommand(string sql, int timeout = 30) => new OdbcCommand(sql, this.NativeConnection) {
        Transaction = (OdbcTransaction)this.Transaction, CommandTimeout = timeout
    };

    public override DbParameter GetParameter(CommandParameter parameter) =>
        new OdbcParameter(parameter.Name, parameter.Value);

    /// <summary>
    /// ODBC binds parameters by position with a bare ? marker, so index is ignored and parameters
    /// must be added in the same order as their markers appear in the SQL.
    /// </summary>
    public override string ParameterPlaceholder(int index) => "?";

    /// <summary>
    /// The model type goes through GetOdbcType, which throws for any type it does not list.
    /// </summary>
    protected override DbParameter GetParameter(string name, ParameterDirection direction, ColumnType dataType,
        int size) => new OdbcParameter(name, GetOdbcType(dataType), size) { Direction = direction };

    /// <summary>
    /// Schemas come from the table list rather than from a schema collection: each TABLE row with a
    /// non-blank schema adds its schema, so views alone never produce a schema, and a schema
    /// holding many tables is passed to AddSchema once per table.
    /// </summary>
    public override void FetchSchemas() {
        this.ClearSchemas();

        // Any failure is swallowed after ClearSchemas has run, leaving an empty or partly filled
        // schema list instead of an error.
        try {
            var s = this.NativeConnection.GetSchema("Tables");
            foreach (DataRow row in s.Rows)
                if (row.TableViewIsTable() && row.TableViewHasSchema()) {
                    var schemaName = row.TableViewSchema();
                    this.AddSchema(schemaName);
                }
        } catch {
            // ignored
        }
    }

    /// <summary>
    /// Unlike FetchSchemas, errors are logged and rethrown; because ClearTables runs first, a
    /// failure leaves the table list empty or partly filled.
    /// </summary>
    public override void FetchTables(bool includeViews) {
        try {
            this.ClearTables();

            // Add tables.
            var dataTable = this.NativeConnection.GetSchema("Tables");
            // FillTables keeps only TABLE and VIEW rows, so rows of any other type in the
            // collection are dropped.
            this.FillTables(dataTable);

            // Optionally add views.
            if (includeViews) {
                var viewsTable = this.NativeConnection.GetSchema("Views");
                this.FillTables(viewsTable);
            }
        } catch (Exception ex) {
            Util.Helper.DebugLog("Error getting tables in ODBC database:", ex);
            throw;
        }
    }

    /// <summary>
    /// A row with a blank schema gets a single-part QualifiedName built with the false flag;
    /// otherwise the schema and the name form a two-part name.
    /// </summary>
    private void FillTables(DataTable t) {
        foreach (DataRow row in t.Rows)
            if (row.TableViewIsTable() || row.TableViewIsView())
                this.AddTable(
                    row.TableViewHasSchema()
                        ? new QualifiedName(row.TableViewSchema(), row.TableViewName())
                        : new QualifiedName(row.TableViewName(), false));
    }

    public override Table NewTable(QualifiedName name) => new OdbcTable(name, this);

    /// <summary>
    /// Counts rows exactly, with one COUNT(*) query per table awaited one after another, so the
    /// cost grows with table count and size. A null array is treated as empty, and a table whose
    /// query fails is logged and left out, yet the method still reports true. Example: three names
    /// where the second query throws give two entries.
    /// </summary>
    public override async Task<(bool Success, TableSizeInformation[] Sizes)> GetApproximateTableSizesAsync(
        QualifiedName[] tableNames) {
        tableNames ??= [];
        var informationList = new List<TableSizeInformation>();
        foreach (var tnm in tableNames) {
            var expanded = this.Expanded(tnm);
            try {
                // The table name is used as Expanded returns it, which depends on ShouldExpand.
                var sql = $"SELECT COUNT (*) FROM {expanded}";
                var rows = (await this.ExecuteScalarAsync(sql)).ToLong();
                informationList.Add(new TableSizeInformation {
                    Name = tnm,
                    // We don't know the number of bytes in the table, so report zero.
                    Bytes = 0,
                    RecordCount = rows
                });
            } catch (Exception ex) {
                Util.Helper.DebugLog(ex);
            }
        }

        return (true, informationList.ToArray());
    }

    /// <summary>
    /// Reads the Columns collection for one table and rebuilds its column list; any error is only
    /// logged, so the table may end with no columns or only those added before the failure.
    /// </summary>
    public override void FetchSingleTableColumns(Table table, bool includeViews) {
        try {
            // Get columns.
            var restrictions = new[] {
                null,
                table.Name.HasParent() ? table.Name.Parent : null,
                table.Name.Name,
                null
            };

            // The restrictions are catalog, schema, table and column; a null catalog and a null
            // column mean all catalogs and every column, and a table without a parent passes a
            // null schema so that any schema matches.
            var dt = this.NativeConnection.GetSchema("Columns", restrictions);
            // Columns are cleared only after GetSchema succeeds, so a failure in that call leaves
            // the previous columns in place.
            table.ClearColumns();
            foreach (DataRow row in dt.Rows) {
                var cd = table.AddColumn(row.ColumnName());
                cd.NotNull = row.ColumnNotNullable();
                // Size, precision and scale read DBNull as zero.
                var size = row.ColumnSize();
                var precision = row.ColumnPrecision();
                var scale = row.ColumnScale();
                var dataType = cd.DataType;
                // Size becomes the precision unless it exceeds 32767, in which case the precision
                // column is used. Example: size 50 gives precision 50; size 2147483647 with
                // precision 0 gives 0, which the VARCHAR and WVARCHAR cases below turn into TEXT
                // or NTEXT.
                dataType.Precision = Convert.ToInt32(Convert.ToInt32(size) <= 32767
                    ? size
                    : precision);
                dataType.Scale = scale;
                // In case of Informix the scale is returned as 10, however, the external precision is in double of the scale, so we need to adjust it.
                if (this.Driver == Odbc.Driver.Informix && dataType.Scale == 10) dataType.Scale = Convert.ToInt32(precision);

                var typeName = row.ColumnTypeName();
                var dataTypeInt = row.ColumnDataType();
                // Known ODBC and SQL Server type codes map straight to a ColumnType; every other
                // code falls back to parsing the driver's type name.
                switch (dataTypeInt) {
                    case -5: // SQL_BIGINT
                        dataType.ColumnType = ColumnType.I8;
                        break;
                    case -2: // SQL_BINARY
                        dataType.ColumnType = ColumnType.BINARY;
                        break;
                    case -3: // SQL_VARBINARY
                        dataType.ColumnType = ColumnType.VARBINARY;
                        break;
                    case -7: // SQL_BIT
                        dataType.ColumnType = ColumnType.BIT;
                        break;
                    case 1: // SQL_CHAR
                        dataType.ColumnType = ColumnType.CHAR;
                        break;
                    case 2: // SQL_NUMERIC
                    case 3: // SQL_DECIMAL
                        dataType.ColumnType = ColumnType.DECIMAL;
                        break;
                    case 8: // SQL_DOUBLE
                        dataType.ColumnType = ColumnType.DOUBLE;
                        break;
                    case 4: // SQL_INTEGER
                        dataType.ColumnType = ColumnType.I4;
                        break;
                    case -8: // SQL_WCHAR
                        dataType.ColumnType = ColumnType.NCHAR;
                        break;
                    case -11: // SQL_GUID
                        dataType.ColumnType = ColumnType.GUID;
                        break;
                    case -1: // SQL_LONGVARCHAR
                        dataType.ColumnType = ColumnType.TEXT;
                        break;
                    case -10: // SQL_WLONGVARCHAR
                        dataType.ColumnType = ColumnType.NTEXT;
                        break;
                    case -9: // SQL_WVARCHAR
                        dataType.ColumnType = ColumnType.NVARCHAR;
                        // In case of some odd drivers (e.g. Progress 9.1D) for a NVARCHAR MAX the length is not provided, it doesn't cause problems technically,
                        // but we want to store the N-VARCHAR MAX data type properly.
                        if (dataType.Precision == 0) dataType.ColumnType = ColumnType.NTEXT;
                        break;
                    case 6: // SQL_FLOAT
                    case 7: // SQL_REAL
                        dataType.ColumnType = ColumnType.FLOAT;
                        break;
                    case 5: // SQL_SMALLINT
                        dataType.ColumnType = ColumnType.I2;
                        break;
                    case -6: // SQL_TINYINT
                        dataType.ColumnType = ColumnType.I1;
                        break;
                    case 12: // SQL_VARCHAR
                        dataType.ColumnType = ColumnType.VARCHAR;
                        // In case of some odd drivers (e.g. Progress 9.1D) for a VARCHAR MAX the length is not provided, it doesn't cause problems technically,
                        // but we want to store the VARCHAR MAX data type properly.
                        if (dataType.Precision == 0) dataType.ColumnType = ColumnType.TEXT;
                        break;
                    case 9: // SQL_DATE
                    case 91: // SQL_TYPE_DATE
                        dataType.ColumnType = ColumnType.DATE;
                        break;
                    case 10: // SQL_TIME
                    case -154: // SQL_SS_TIME2
                        dataType.ColumnType = ColumnType.TIME;
                        break;
                    // Code 11 becomes TIMESTAMP while 93 becomes DATETIME, so the result depends
                    // on which of the two codes the driver reports.
                    case 11: // SQL_TIMESTAMP
                        dataType.ColumnType = ColumnType.TIMESTAMP;
                        break;
                    case 93: // SQL_TYPE_TIMESTAMP
                        dataType.ColumnType = ColumnType.DATETIME;
                        break;
                    case -151: // SQL_SS_UDT
                        dataType.ColumnType = ColumnType.HIERARCHYID;
                        break;
                    case -152: // SQL_SS_XML
                        dataType.ColumnType = ColumnType.XML;
                        break;

                    // For some drivers the data types are not fetched from the catalog properly.
                    default:
                        // Look up the data type from the type name.
                        cd.ParseTypeName(typeName);
                        break;
                }

                // The check is a case-sensitive suffix test on the type name: "int identity" gives
                // true, but "INT IDENTITY" does not match.
                cd.Incrementing = typeName.EndsWith("identity");
            }
        } catch (Exception ex) {
            Util.Helper.DebugLog($"Error getting columns for {table.Name}", ex);
        }
    }

    /// <summary>
    /// Reads the Indexes collection and groups its rows into model indexes by name, with each row
    /// adding one column in row order.
    /// </summary>
    public override void FetchSingleTableIndexes(Table table) {
        // Indexes are cleared before the lookup, so a driver that cannot supply the Indexes
        // collection leaves the table with no indexes and raises no error.
        table.ClearIndexes();

        try {
            DataTable dt;
            try {
                dt = this.NativeConnection.GetSchema("Indexes", [null, table.Name.Parent, table.Name.Name]);
            } catch {
                return;
            }

            var hasPrimaryKey = false;
            Meta.Model.Index possiblePrimaryKey = null;
            foreach (DataRow row in dt.Rows) {
                var indexName = row.IndexName();
                var isDescending = row.IndexIsDescending();
                var indexColumnName = row.IndexColumnName();
                // Rows without a column name are skipped, such as statistics rows that describe
                // the whole table rather than an index column.
                if (indexColumnName.IsNullOrWhiteSpace()) continue;
                var index = table.GetOrAddIndex(indexName);
                // Only the first row that IndexIsClustered reports marks its index Primary; once
                // hasPrimaryKey is set, no later index is marked this way.
                if (!hasPrimaryKey && row.IndexIsClustered()) {
                    hasPrimaryKey = true;
                    index.Type = IndexType.Primary;
                }

                // When any other index's row is unique, its type is switched to Unique and the
                // first such index is remembered as possiblePrimaryKey.
                if (index.Type != IndexType.Primary && row.IndexIsUnique()) {
                    index.Type = IndexType.Unique;
                    possiblePrimaryKey ??= index;
                }

                index.AddColumn(indexColumnName,
                    isDescending ? Meta.Model.Index.IndexDirection.Descending : Meta.Model.Index.IndexDirection.Ascending);
            }

            // After all rows, possiblePrimaryKey is promoted to Primary only if no row set
            // hasPrimaryKey.
            if (!hasPrimaryKey && possiblePrimaryKey != null) possiblePrimaryKey.Type = IndexType.Primary;
        } catch (Exception ex) {
            Util.Helper.DebugLog($"Error getting indexes for {table.Name}", ex);
        }
    }

    /// <summary>
    /// Builds one entry per index across all known tables by keeping only the rows whose column
    /// ordinal is 1. Errors are logged and rethrown, with IndexInfos left cleared or partly filled.
    /// </summary>
    public override TableIndexInfo[] FetchAllIndexes() {
        try {
            this.IndexInfos.Clear();
            foreach (var t in this.TableNames) {
                // Select() with no filter returns every row of the schema table as an array.
                var w = this.NativeConnection.GetSchema("Indexes", [null, t.Parent, t.Name]).Select();

                // The table name is taken from the row as a single-part name, so the schema of t
                // is not carried into the entry.
                var ii = w.Where(a => a.IndexColumnOrdinal() == 1).Select(a => new TableIndexInfo {
                    IndexName = a.IndexName(), TableName = new QualifiedName(a.IndexTableName(), false)
                });
                this.IndexInfos.AddRange(ii);
            }

            return this.IndexInfos.ToArray();
        } catch (Exception ex) {
            Util.Helper.DebugLog("Error fetching all indexes", ex);
            throw;
        }
    }

    /// <summary>
    /// Constraints are only cleared and none are read, so every ODBC table ends with an empty
    /// constraint list.
    /// </summary>
    public override void FetchSingleTableConstraints(Table table) => table.ClearConstraints();

    /// <summary>
    /// Casts the server's shared connection, so it throws InvalidCastException if that connection
    /// is not an OdbcConnection.
    /// </summary>
    public OdbcConnection NativeConnection => (OdbcConnection)this.ParentServer.Connection.DbConnection;

    /// <summary>
    /// Builds the where clause for keyset paging. It selects rows whose key tuple sorts before the
    /// tracked values and that also match the combined global and local filters. Example with
    /// keys A and B holding ParamValue pA and pB: " where ((A&lt;pA) or(A=pA AND B&lt;pB)) ". The
    /// text is returned only when CheckForInjection finds nothing; otherwise the result is null and
    /// injErr carries its message.
    /// </summary>
    protected override string CreateWhereClause(IList<PkValueTracker> trackerList, string globalWhere,
        string localWhere, out string injErr) {
        var res = new StringBuilder();
        injErr = string.Empty;

        // No primary key ?
        if (trackerList == null) {
            // Without a key the clause holds only the filters, and it is the empty string when
            // both filters are null or empty.
            if (!string.IsNullOrEmpty(globalWhere) || !string.IsNullOrEmpty(localWhere)) {
                res.Append(" where ");
                res.Append(CombineWhere(globalWhere, localWhere));
                res.Append(' ');
                return !CheckForInjection(res.ToString(), out injErr) ? res.ToString() : null;
            }

            return string.Empty;
        }

        // Primary key identified
        res.Append(" where (");
        // Clause i holds an equality test on every earlier key plus a less-than test on key i, so
        // together the clauses express lexicographic less-than over the key columns in list order.
        for (var i = 0; i < trackerList.Count; i++) {
            res.Append('(');
            if (i > 0)
                for (var j = 0; j < i; j++)
                    res.Append(
                        $"{trackerList[j].KeyName.Name}={trackerList[j].ParamValue} AND ");
            res.Append($"{trackerList[i].KeyName.Name}<{trackerList[i].ParamValue}");
            res.Append(')');
            // The or gets no trailing space because the next clause opens with its own
            // parenthesis.
            if (i < trackerList.Count - 1) res.Append(" or");
        }

        res.Append(')');
        // The filters are joined with and, so they narrow the key range rather than widening
        // the selected rows.
        if (!string.IsNullOrEmpty(globalWhere) || !string.IsNullOrEmpty(localWhere))
            res.Append($" and ({CombineWhere(globalWhere, localWhere)}) ");
        res.Append(' ');
        return !CheckForInjection(res.ToString(), out injErr) ? res.ToString() : null;
    }

    /// <summary>
    /// UseDatabase rewrites the connection string, which ADO.NET accepts only while the connection
    /// is closed, so it must come before Open.
    /// </summary>
    public override void Connect() {
        try {
            this.ParentServer.Connection.UseDatabase(this.Name.Name);
            this.NativeConnection.Open();
        } catch (Exception ex) {
            Util.Helper.DebugLog("Error in OdbcDatabase.Connect", ex);
            // Callers receive a plain Exception carrying only the original message; the original
            // exception and its stack trace reach only the debug log.
            throw new Exception(ex.Message);
        }
    }

    public override int ExecuteSql(string sqlCommand, int timeout = 30) {
        using var command = this.GetCommand(sqlCommand, timeout);
        return command.ExecuteNonQuery();
    }

    /// <summary>
    /// Shows the DSN only in DSN mode; connection-string mode shows the fixed text Custom rather
    /// than the string itself.
    /// </summary>
    public override string BasicDescription => this.Info.OdbcConnMode switch {
        OdbcConnectionMode.Dsn => this.Info.OdbcDsn,
        OdbcConnectionMode.ConnectionString => "Custom",
        _ => "Unknown"
    };

    /// <summary>
    /// A name is delimited only when IdentifierDelimitation is on and the name neither starts with
    /// the engine's opening delimiter nor ends with its closing one, so an already delimited name
    /// is not wrapped again.
    /// </summary>
    protected override bool ShouldExpand(string name) =>
        this.Info.IdentifierDelimitation && !name.StartsWithSimple(this.Engine.OpeningDelimiter) &&
        !name.EndsWithSimple(this.Engine.ClosingDelimiter);

    /// <summary>
    /// Reserved words follow UnderlyingEngineType, so Informix and Progress sources get their own
    /// lists instead of the generic ODBC one.
    /// </summary>
    protected override FrozenSet<string> ReservedWords => DatabaseReservedWords.Get(this.UnderlyingEngineType);

    /// <summary>
    /// The driver check comes first, so an Informix driver wins even when Engine.Type is Progress;
    /// anything else falls back to ODBC.
    /// </summary>
    public virtual EngineType UnderlyingEngineType {
        get {
            if (this.Driver == Odbc.Driver.Informix) return EngineType.Informix;
            if (this.Engine.Type == EngineType.Progress) return EngineType.Progress;
            return EngineType.ODBC;
        }
    }

    public string Driver => this.NativeConnection.Driver;

    /// <summary>
    /// Always picks SingleRowValues, whatever column types are passed in.
    /// </summary>
    public override LoadMode OptimalLoadMode(IEnumerable<ColumnDataType> dataTypes) => LoadMode.SingleRowValues;

    /// <summary>
    /// Translates model types to OdbcType for parameters. Unsigned types go to a wider signed type,
    /// for example UI2 to Int and UI4 to BigInt. Any type not listed throws
    /// SwitchExpressionException.
    /// </summary>
    private static OdbcType GetOdbcType(ColumnType t) => t switch {
        ColumnType.I1 => OdbcType.TinyInt,
        ColumnType.I2 or ColumnType.UI1 => OdbcType.SmallInt,
        ColumnType.UI2 or ColumnType.I3 or ColumnType.UI3 or ColumnType.I4 => OdbcType.Int,
        ColumnType.UI4 or ColumnType.I8 or ColumnType.UI8 or ColumnType.YEAR => OdbcType.BigInt,
        ColumnType.FLOAT or ColumnType.DOUBLE => OdbcType.Double,
        ColumnType.DECIMAL or ColumnType.MONEY_FRAC4 or ColumnType.MONEY_FRAC2 or ColumnType.SMALLMONEY_mssql =>
            OdbcType.Decimal,
        ColumnType.DATE => OdbcType.Date,
        ColumnType.SMALLDATETIME_mssql => OdbcType.SmallDateTime,
        ColumnType.DATETIME or ColumnType.DATETIME2_mssql => OdbcType.DateTime,
        ColumnType.TIME => OdbcType.Time,
        ColumnType.TIMESTAMP => OdbcType.Timestamp,
        ColumnType.TIMESTAMP_BIN => OdbcType.Timestamp,
        ColumnType.CHAR => OdbcType.Char,
        ColumnType.NCHAR => OdbcType.NChar,
        ColumnType.ROWID_ora => OdbcType.Char,
        ColumnType.UROWID_ora => OdbcType.Char,
        ColumnType.VARCHAR => OdbcType.VarChar,
        ColumnType.NVARCHAR => OdbcType.NVarChar,
        ColumnType.BIT or ColumnType.BOOLEAN => OdbcType.Bit,
        ColumnType.BINARY or ColumnType.IMAGE_mssql or ColumnType.BLOB or ColumnType.RAW_ora or ColumnType.LONG_RAW_ora
            => OdbcType.Binary,
        ColumnType.VARBINARY or ColumnType.VARBINARYMAX_mssql => OdbcType.VarBinary,
        ColumnType.VARCHARMAX_mssql or ColumnType.TEXT or ColumnType.XML or ColumnType.LONG_ora => OdbcType.Text,
        ColumnType.NVARCHARMAX_mssql or ColumnType.NTEXT => OdbcType.NText,
        ColumnType.GUID => OdbcType.UniqueIdentifier,
        _ => throw new System.Runtime.CompilerServices.SwitchExpressionException(t)
    };
}
