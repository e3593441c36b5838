/*
 * Reads Oracle data dictionary views into the shared metadata model and supplies Oracle-specific
 * SQL, parameter handling and execution for the rest of the tool. Connect opens the driver
 * connection and records version facts that later code branches on. MajorVersion chooses between
 * SQL for major version 8 and below and newer SQL, 12.2 raises the identifier limit, and
 * max_string_size sets the literal length limit. ReadMetadataAsync runs the fetches in a fixed
 * order because later steps look up what earlier ones stored: columns resolve user data types,
 * constraints find indexes by name, and foreign keys reuse the key indexes gathered in the same
 * pass. Every dictionary query is limited by the owner list that SetSchema builds from the
 * connection settings.
 */
using System.Data;
using System.Data.Common;
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;
using Devart.Data.Oracle;
using Meta;
using Meta.Cdc;
using Meta.Engines;
using Meta.Extensions;
using Meta.Interfaces;
using Meta.Model;
using Meta.Readers;
using Meta.Writer;
using Microsoft.SqlServer.Types;
using Util;
using Util.Extensions;
using IndexDirection = Meta.Model.Index.IndexDirection;

namespace MetaAdapter.Dbs.Oracle;

public partial class OracleDatabase : ParsingDatabase, IMessageCollectingDatabase
{
    private readonly Dictionary<string, DBAssembly> assemblies = new();
    /// <summary>
    /// Keyed by file name. Dictionary.Add in AddFile throws on a duplicate, so each name can be
    /// registered only once per database object.
    /// </summary>
    private readonly Dictionary<string, DbFile> files = new();
    /// <summary>
    /// Keyed by user name through AddRole; a second role for the same user throws from
    /// Dictionary.Add.
    /// </summary>
    private readonly Dictionary<string, DbRoles> roles = new();
    private readonly Dictionary<QualifiedName, Meta.Rule> rules = new();
    /// <summary>
    /// Filled by FetchSequences, which clears it first. Each entry carries rebuilt CREATE SEQUENCE
    /// text, while the base class keeps a plain Sequence entry for the same name.
    /// </summary>
    private readonly Dictionary<QualifiedName, OracleSequence> sequences = new();
    private readonly Dictionary<QualifiedName, Synonym> synonyms = new();
    /// <summary>
    /// Filled from all_source by FetchRoutinesDdlSafe. Specifications and bodies are kept in
    /// separate dictionaries because all_source lists a package and its body under the same name
    /// with different types.
    /// </summary>
    private readonly Dictionary<QualifiedName, OraclePackageHeader> packageHeaders = new();
    private readonly Dictionary<QualifiedName, OraclePackageBody> packageBodies = new();

    /// <summary>
    /// This constructor leaves Info unset and does not call SetSchema, so the owner list used by
    /// OwnerWhereFor is built only through the ConnInfo constructor.
    /// </summary>
    public OracleDatabase(Server parentServer, string? name = null)
        : base(parentServer, name)
    {
    }

    /// <summary>
    /// Info has to be assigned before SetSchema runs, because the owner list is built from
    /// Info.Username and Info.IncludeSystemTableOwners; the SID doubles as the database name.
    /// </summary>
    public OracleDatabase(ConnInfo info)
        : this(new OracleServer(info), info.OracleSid)
    {
        Info = info;
        SetSchema();
    }

    /// <summary>
    /// Registers factories keyed by EngineType.Oracle, so generic code can create an OracleDatabase
    /// from connection info and OracleColumn objects from a column name. It must run before
    /// anything looks up the Oracle entry in those tables.
    /// </summary>
    public static void Creator()
    {
        IDatabase.creators[EngineType.Oracle] = info => new OracleDatabase(info);
        TableColumn.Creator[EngineType.Oracle] = (engine, name) => new OracleColumn(name, engine);
    }


    #region Shared-------------------------------

    /// <summary>
    /// Tells callers they may use the FetchAll...AtOnce methods, which load columns, indexes and
    /// constraints for every table with one query each instead of one query per table.
    /// </summary>
    public override bool CanReadAllMetadataAtOnce => true;

    public override ApproximateTableSizesMode ApproximateTableSizesCapability => ApproximateTableSizesMode.AllTables;

    /// <summary>
    /// Oracle folds unquoted identifiers to uppercase, so names are compared case-insensitively on
    /// their uppercased form.
    /// </summary>
    public override IdentifierComparisonMode NameComparisonMode => IdentifierComparisonMode.UppercasedInsensitive;

    public DbConnection NativeConnection => this.OraManagedConnection;

    /// <summary>
    /// Casts the server's shared connection to the Devart type; the cast throws if that connection
    /// came from another driver.
    /// </summary>
    public OracleConnection OraManagedConnection => (OracleConnection)ParentServer.Connection.DbConnection;

    /// <summary>
    /// The steps run in order: the database name is set before the connection opens, and the
    /// version and string-size queries need the open connection. The 12.2 check relies on
    /// SetServerVersion having stored the version first.
    /// </summary>
    public override void Connect()
    {
        SetSerializerOptions();

        ParentServer.Connection.UseDatabase(Name.Name);

        NativeConnection.Open();

        SetServerVersion();
        SetNativeServerVersion();
        SetSupportsExtendedStrings();

        if (VersionAtLeast("12.2"))
        {
            // AS of 12.2 the identifier name limit is 128 regardless of compatibility mode
            ((OracleEngine)Engine).MaxIdentifierLengthOverride = 128;
        }
    }

    private static void SetSerializerOptions()
    {
        // Reading the static Default property forces the serializer context to be created at
        // connect time instead of on first CDC use.
        _ = OracleCdcTarget.TableInfoSerializerContext.Default;
    }

    private void SetServerVersion()
    {
        if (NativeConnection.ServerVersion.HasContent())
        {
            // Takes the text before the first '-' and keeps its last space-separated word, so
            // "Name Release X.Y - Suffix" yields "X.Y". Text without a '-' is split as a whole.
            string[] versionParts = NativeConnection.ServerVersion.Split('-')[0].Trim().Split(' ');
            ParentServer.Version = versionParts[^1];
        }
        else
        {
            Util.Helper.DebugLog("Server version not available", null, null);
        }
    }

    private void SetNativeServerVersion()
    {
        try
        {
            // Reset first so that the += below appends to an empty string, not to text left from
            // an earlier Connect.
            ParentServer.NativeVersion = string.Empty;

            using var reader = GetReader("select * from v$version", 15);
            // If v$version returns no row, reader[0] throws and the catch falls back to the
            // driver-reported version with an "Oracle ~ OCI:" prefix.
            reader.Read();
            ParentServer.NativeVersion += reader[0].ToString();
        }
        catch
        {
            ParentServer.NativeVersion = "Oracle ~ OCI:" + NativeConnection.ServerVersion;
        }
    }

    private void SetSupportsExtendedStrings()
    {
        try
        {
            // Set to false before the query, so a failing query or an empty result leaves it
            // false. Servers below major version 12 never run the query.
            SupportsExtendedStrings = false;

            if (MajorVersion >= 12)
            {
                using var reader = GetReader("select value from v$parameter where name = 'max_string_size'", 15);
                reader.Read();
                // Only the exact value EXTENDED turns the flag on; any other value, such as
                // STANDARD, keeps the 4000-character limit.
                SupportsExtendedStrings = reader[0].ToString() == "EXTENDED";
            }
        }
        catch { /* ignore */ }
        finally
        {
            // Runs in finally, so the literal limit is set even when the query throws. A server
            // below 12, or one whose query fails, ends with a limit of 4000.
            if (Engine is OracleEngine eng)
            {
                // If extended strings supported, Oracle has a max literal length of 32767
                eng.LiteralCharLimit = SupportsExtendedStrings ? 32767 : 4000;
            }
        }
    }
    #endregion

    #region + Database Objects Belonging to Owner +-
    /// <summary>
    /// Dictionary.Add throws on a duplicate file name, so a caller cannot replace an entry by
    /// adding it again.
    /// </summary>
    public DbFile AddFile(string pName, string pFile, string pSize, string pMaxSize, string pGrowth, DbFileUsage pUsage)
    {
        var dbfile = new DbFile(pName, pFile, pSize, pMaxSize, pGrowth, pUsage);
        files.Add(dbfile.Name, dbfile);
        return dbfile;
    }

    public DbRoles AddRole(string pUserName, bool pOwner, bool pAccessAdmin, bool pSecurityAdmin, bool pDdlAdmin, bool pDataReader, bool pDataWriter, bool pDenyDataReader, bool pDenyDataWriter)
    {
        var newRole = new DbRoles(pUserName, pOwner, pAccessAdmin, pSecurityAdmin, pDdlAdmin, pDataReader, pDataWriter, pDenyDataReader, pDenyDataWriter);
        roles.Add(newRole.UserName, newRole);
        return newRole;
    }

    public DBAssembly AddAssembly(string pName, string pFile, string pPermission, DateTime pCreate, DateTime pModify)
    {
        var newAssembly = new DBAssembly(pName, pFile, pPermission, pCreate, pModify);
        assemblies.Add(newAssembly.Name, newAssembly);
        return newAssembly;
    }

    /// <summary>
    /// Shown as the connection user name followed by @ and the SID, both taken from the connection
    /// settings as given.
    /// </summary>
    public override string BasicDescription => this.UserNameConnected() + "@" + Info.OracleSid;
    private string UserNameConnected() => Info.Username;

    private bool IsSysDbaConnMode() => Info.OracleConnMode == Meta.OracleConnectionMode.SysDba;
    #endregion

    #region + Schema +------------------------------
    /// <summary>
    /// Double quotes are stripped from the user name before the comparison, which ignores case.
    /// FirstOrDefault returns null when no schema matches, whatever the null-forgiving operator
    /// suggests.
    /// </summary>
    public override string DefaultSchema => SchemaNames.FirstOrDefault(a => a.Equals(Info?.Username?.Replace("\"", string.Empty) ?? string.Empty, StringComparison.InvariantCultureIgnoreCase))!;

    public override void FetchSchemas()
    {
        // Clears the schema list first so repeated calls do not add duplicates; the owner filter
        // limits the list to the connected user and the extra owners from the connection settings.
        ClearSchemas();
        string sql = $"""
                      SELECT username AS "owner" 
                      FROM all_users 
                      WHERE 1=1 {OwnerWhereFor("username")}
                      ORDER BY username
                      """;

        ProcessRecordsSafe(sql, row =>
        {
            string owner = row["owner"].ToString()!;
            AddSchema(owner);
        });
    }

    public override string SchemaSql(string schema) => $"""
                                                        CREATE SCHEMA {Expanded(schema)}
                                                        """;

    /// <summary>
    /// An unqualified name goes to the connected user's schema: the user name as given when that
    /// schema exists, otherwise the first schema equal to it ignoring case. First throws when
    /// neither exists. A qualified name keeps its own parent.
    /// </summary>
    public override string ObjectSchema(QualifiedName name) => !name.HasParent() ? SchemaExists(Info.Username) ? Info.Username : SchemaNames.First(a => a.Equals(Info.Username, StringComparison.OrdinalIgnoreCase)) : name.Parent;
    #endregion

    #region + Data Types +--------------------------
    /// <summary>
    /// Reads collection types from ALL_COLL_TYPES and registers them as ARRAY user data types.
    /// Servers below major version 10 skip the query and keep an empty list after the clear.
    /// </summary>
    public override void FetchUserDataTypes()
    {
        ClearUserDataTypes();
        if (MajorVersion < 10)
            return;

        string sql = "select * from ALL_COLL_TYPES where 1=1" + OwnerWhereFor("OWNER");

        ProcessRecordsSafe(sql, row =>
        {
            string owner = (string)row["OWNER"];
            string typeName = (string)row["TYPE_NAME"];
            // UPPER_BOUND becomes the precision of the ARRAY type, so the collection's size limit
            // travels with the type into columns that use it.
            int varrayMaxSize = row["UPPER_BOUND"].ToNullableInteger() ?? -1;
            string? elementType = (string?)row["ELEM_TYPE_NAME"];
            var userDataType = new UserDataType(new(owner, typeName), ColumnType.ARRAY, varrayMaxSize, 0, isNullable: false) { IsCollection = true };

            // A throwaway column is used only to run the Oracle type-name parser on the element
            // type name; its name and engine are not used further.
            var elementDataType = new OracleColumn("temp", new OracleEngine());
            elementDataType.ParseTypeName(elementType!);

            userDataType.ArrayElementDataType = elementDataType.DataType;

            // Collections whose element type the parser cannot map are not registered. Columns of
            // such a type then fall back to ParseTypeName in FetchTableColumns.
            if (elementDataType.DataType.ColumnType != ColumnType.Unknown)
            {
                AddUserDataType(userDataType);
            }
        });
    }

    public override string DropUDTDdl(QualifiedName udtName) => $"drop type {Expanded(udtName)}";

    /// <summary>
    /// nameOverride lets the caller drop a type under another name than the one stored in the
    /// model.
    /// </summary>
    public override string UserDataTypeDdlDrop(UserDataType item, QualifiedName? nameOverride = null)
    {
        var qualifiedName = nameOverride ?? item.Name;
        string udtName = Expanded(qualifiedName);
        return $"DROP TYPE {udtName}";
    }
    #endregion

    #region + Tables +------------------------------
    public override Table NewTable(QualifiedName name) => new OracleTable(name, this);

    public override void FetchTables(bool includeViews)
    {
        ClearTables();
        // Servers of major version 8 and below get the (+) outer-join SQL. Both variants return
        // owner first and table name second, because those two values are read by position.
        string sql = MajorVersion > 8 ? GetTablesSql(includeViews) : GetTablesSqlOld(includeViews);

        ProcessRecordsSafe(sql, row =>
        {
            // A null owner falls back to the connected user name; a missing comment stays null.
            string owner = row[0].ToNullableString() ?? UserNameConnected(),
                name = row[1].ToString()!,
                comment = row["comments"].ToNullableString();
            AddTable(new QualifiedName(owner, name)).Comment = comment;
        });
    }

    /// <summary>
    /// Returns null when there is nothing to filter, so the caller's query keeps no table
    /// condition.
    /// </summary>
    protected override StringBuilder? GetTableFilterSql(QualifiedName[]? tableNames, string nameColumn, string? schemaColumn = null)
    {
        if (tableNames == null || tableNames.Length == 0)
            return null;

        // Up to 999 names fit one IN list and are handled by the base class unchanged.
        if (tableNames.Length < 1000)
            return base.GetTableFilterSql(tableNames, nameColumn, schemaColumn);

        // Oracle has a limit of 1000 values in a single IN() statement
        var sb = new StringBuilder(24 * tableNames.Length);
        sb.Append('(');

        // Names are cut into groups of 1000 joined by OR. With 2500 names the loop emits groups
        // 0-999 and 1000-1999, and the block after it emits 2000-2499. With exactly 1000 names the
        // loop does not run and that block covers all of them.
        int offset = 1000;
        for (; offset < tableNames.Length; offset += 1000)
        {
            sb.AppendLine();
            sb.Append($" {nameColumn} with ");
            sb.Append(base.GetTableFilterSql(tableNames[(offset - 1000)..offset], nameColumn, schemaColumn));
            sb.Append(')');
            // Inside the loop offset is always below the length, so every group written here is
            // followed by OR. After the loop offset - 1000 is always below the length, so the
            // remainder group always closes the expression.
            if (offset != tableNames.Length)
                sb.Append(" or ");
        }

        if (offset - 1000 != tableNames.Length)
        {
            sb.AppendLine();
            sb.Append($" {nameColumn} with ");
            sb.Append(base.GetTableFilterSql(tableNames[(offset - 1000)..], nameColumn, schemaColumn));
            sb.Append(')');
        }

        sb.Append(')');
        return sb;
    }

    public string RenameTable(QualifiedName fromName, QualifiedName toName) => $"ALTER TABLE {Expanded(fromName)} RENAME TO {Expanded(toName)}";

    /// <summary>
    /// The comment text goes through Escape before it is placed inside the single-quoted literal.
    /// </summary>
    public override string TableCommentSql(QualifiedName tableName, string comment) => $"COMMENT ON TABLE {Expanded(tableName)} IS '{Escape(comment)}'";

    public override async Task<long> GetTableRecordCountAsync(QualifiedName name, string? whereClause, int timeout = 30)
    {
        // The where clause is inserted as given after WHERE; a null or empty clause counts every
        // row.
        string? where = whereClause.HasContent() ? "WHERE " + whereClause : null;
        string sql = $"SELECT COUNT(*) FROM {Expanded(name)} {where}";
        return (await ExecuteScalarAsync(sql, timeout)).ToLong();
    }

    /// <summary>
    /// Sizes come from optimizer statistics (num_rows) and segment bytes, so they are approximate.
    /// A table without statistics or segments reports 0 rather than null.
    /// </summary>
    public override async Task<(bool Success, TableSizeInformation[] Sizes)> GetApproximateTableSizesAsync(QualifiedName[] tableNames)
    {
        var tableSizes = new List<TableSizeInformation>(64);

        Action<IDataRecord> addTableSize = row =>
        {
            string owner = row["owner"].ToString()!;
            string name = row["table_name"].ToString()!;
            long numRows = row["num_rows"].ToNullableLong() ?? 0;
            long tableBytes = row["bytes"].ToNullableLong() ?? 0;

            var foundName = QualifiedName.ParsedCaseSensitivity(new QualifiedName(owner, name), NameComparisonMode);
            tableSizes.Add(new TableSizeInformation
                {
                    Name = foundName, RecordCount = numRows, Bytes = tableBytes
                });
        };

        string sql = $"""
            SELECT
              ut.owner,
              ut.table_name,
              ut.num_rows,
              SUM(s.bytes) AS bytes
            FROM all_tables ut
            LEFT JOIN all_segments s
              ON s.owner = ut.owner AND s.segment_name = ut.table_name AND s.segment_type IN ('TABLE', 'TABLE PARTITION')
            WHERE 1=1 {OwnerWhereFor("ut.owner")}
            {GetTableFilterSql(tableNames, "ut.table_name", "ut.owner")}
            GROUP BY ut.owner, ut.table_name, ut.num_rows
            """;

        // The first query reads all_segments for every listed owner. If it fails, a second query
        // that reads only user_segments runs with the same row handler.
        bool success = await ProcessRecordsSafeAsync(sql, addTableSize);

        if (!success)
        {
            // In this second query only tables owned by the connected user, matched as given or
            // uppercased, get a byte count. It is summed over all of that table's segments. Other
            // owners' tables return null bytes, which the handler turns into 0.
            sql = $"""
              select t.owner, t.table_name, t.num_rows,
                     case when t.owner = '{UserNameConnected()}' or t.owner = upper('{UserNameConnected()}')
                          then (select sum(s.bytes) from user_segments s where s.segment_name = t.table_name) end as bytes
              from all_tables t
              where 1=1 {OwnerWhereFor("t.owner")}
              {GetTableFilterSql(tableNames, "t.table_name", "t.owner")}
              """;

            await ProcessRecordsSafeAsync(sql, addTableSize);
        }

        // Always reports success with whatever rows were collected, which can be an empty array.
        return (true, tableSizes.ToArray());
    }
    #endregion

    #region + Table Columns +------------------------
    public override void FetchAllTableColumnsAtOnce()
    {
        // Every table is cleared first because the unfiltered FetchTableColumns appends columns
        // for all tables in one query.
        Tables.ForEach(static a => a.ClearColumns());
        FetchTableColumns();
    }

    public override void FetchSingleTableColumns(Table table, bool includeViews)
    {
        table.ClearColumns();
        // The query is restricted to this one table through TableFilter, so only its columns are
        // reloaded.
        FetchTableColumns(table.Name);
    }

    public void FetchTableColumns(QualifiedName? tableNameFilter = null)
    {
        // Both branches define the same CTE, which keeps only owner and table pairs found in
        // all_tables. Joining on it excludes view columns from all_tab_columns.
        string tempCols = MajorVersion >= 12 ? "ora12_temp_columns" : "ora11_temp_columns";

        string sql;
        if (MajorVersion > 8)
        {
            sql = $"""
                   WITH {tempCols} AS (SELECT owner, table_name, 'TABLE' table_type FROM all_tables)
                   SELECT utc.column_name, utc.data_type, utc.data_default,
                          utc.data_precision, utc.data_length, utc.char_length, utc.data_scale, utc.char_col_decl_length,
                          utc.nullable, utc.table_name, utc.owner, 
                          cc.comments, utc.identity_column, utc.data_type_owner type_owner
                   FROM all_tab_columns utc
                   LEFT JOIN all_col_comments cc ON cc.table_name = utc.table_name AND cc.column_name = utc.column_name AND cc.owner = utc.owner 
                   INNER JOIN {tempCols} tc ON tc.owner = utc.owner and tc.table_name = utc.table_name and tc.table_type = 'TABLE'
                   WHERE 1=1 {OwnerWhereFor("utc.owner")} {TableFilter(tableNameFilter, "utc.owner", "utc.table_name")}  
                   """;
        }
        else
        {
            // Servers of major version 8 and below select the constant 'NO' instead of
            // identity_column, so the reader code stays the same.
            sql = $"""
                   WITH {tempCols} AS (SELECT owner, table_name, 'TABLE' table_type FROM all_tables)
                   SELECT 
                          utc.column_name, utc.data_type, utc.data_default,
                          utc.data_precision, utc.data_length, utc.char_length, utc.data_scale, utc.char_col_decl_length,
                          utc.nullable, utc.table_name, utc.owner, 
                          cc.comments, 'NO' identity_column, utc.data_type_owner type_owner
                   FROM all_tab_columns utc
                   LEFT JOIN all_col_comments cc ON cc.table_name = utc.table_name AND cc.column_name = utc.column_name AND cc.owner = utc.owner 
                   INNER JOIN {tempCols} tc ON tc.owner = utc.owner and tc.table_name = utc.table_name and tc.table_type = 'TABLE'
                   WHERE 1=1 {OwnerWhereFor("utc.owner")} {TableFilter(tableNameFilter, "utc.owner", "utc.table_name")}  
                   """;
        }

        // Declared outside the row callback and passed by ref to SetTableForFetch, so the current
        // table is kept from one row to the next.
        Table? table = null;
        ProcessRecordsSafe(sql, row =>
        {
            string? tableOwner = row["owner"].ToNullableString(),
                tableName = row["table_name"].ToString();
            string name = row["column_name"].ToString()!,
                comment = row["comments"].ToString()!,
                typeName = row["data_type"].ToString()!;
            string? defaultVal = row["data_default"].ToNullableString(),
                userDataTypeOwner = row["type_owner"].ToNullableString();
            // A missing numeric value becomes -1, so the precision choice below can tell an absent
            // value from a real one.
            int charLength = row["char_length"].ToNullableInteger() ?? -1,
                precision = row["data_precision"].ToNullableInteger() ?? -1,
                scale = row["data_scale"].ToNullableInteger() ?? -1,
                length = row["data_length"].ToNullableInteger() ?? -1;
            bool notNull = row["nullable"].ToNullableString().EqualsSimple("N"), identityCol = row["identity_column"].ToNullableString().EqualsSimple("YES");

            var tableNameQualifiedName = new QualifiedName(tableOwner, tableName);
            // When SetTableForFetch returns false, the row is skipped and no column is added.
            if (!SetTableForFetch(tableNameQualifiedName, ref table, " column not found in database"))
                return;

            string colNameOnly = new QualifiedName(name, false).Name;

            // Get the data type name without the precision/scale values
            if (Regex.IsMatch(typeName, @"INTERVAL (YEAR|DAY)"))
            {
                // Interval names carry their precision inside the words, as in "INTERVAL DAY(2) TO
                // SECOND(6)", so they are cut at the first space and become "INTERVAL". Other
                // types such as "TIMESTAMP(6)" are cut at the parenthesis and become "TIMESTAMP".
                typeName = typeName.Split(' ')[0];
            }
            else if (typeName.Contains('('))
            {
                typeName = typeName.Split('(')[0];
            }

            var col = table!.AddColumn(colNameOnly);
            col.Comment = comment;
            col.NotNull = notNull;
            col.Incrementing = identityCol;

            // A type registered by FetchUserDataTypes under the column's type owner takes priority
            // over name parsing. The column then gets a clone of the collection's element type and
            // its size bound as precision.
            var qualifiedName = new QualifiedName(userDataTypeOwner, typeName);
            var userDefinedType = UserDataTypeFind(qualifiedName);
            if (userDefinedType is not null)
            {
                col.DataType = new ColumnDataType(EngineType.Oracle)
                {
                    ColumnType = ColumnType.UserDefinedType, UserTypeName = userDefinedType.Name, ArrayElementType = userDefinedType.ArrayElementDataType.Clone(), Precision = userDefinedType.Precision
                };
            }
            else
            {
                col.ParseTypeName(typeName);
            }

            // The default is parsed after the type is known, because the parser is given the
            // column type.
            col.Default = Engine.ParseDefaultValue(defaultVal, col.DataType.ColumnType);

            // data_scale is stored unchanged, so -1 marks a column without a declared scale.
            col.DataType.Scale = scale;


            int target;

            // Precision comes from a different dictionary column for each kind of type. Timestamps
            // use data_scale, the digits of fractional seconds. RAW uses data_length in bytes.
            // Other types use char_length when it is between 1 and 32767, otherwise
            // data_precision. For example, VARCHAR2(50 CHAR) gives 50, while NUMBER(10,2) has
            // char_length 0 and gives 10.
            if ((col.DataType.ColumnType == ColumnType.TIMESTAMP || col.DataType.ColumnType == ColumnType.TIMESTAMP_WITH_TZ))
                target = scale;
            else if (col.DataType.ColumnType == ColumnType.RAW_ora)
                target = length;
            else
                target = charLength > 0 && charLength <= 32767 ? charLength : precision;

            col.DataType.Precision = target;

            // A DECIMAL column with no declared precision arrives here as -1 and is widened to 38.
            // Its scale becomes 10 when no scale was given either.
            if (col.DataType is {ColumnType: ColumnType.DECIMAL} && col.DataType.Precision < 1)
            {
                col!.DataType.Precision = 38;
                if (col!.DataType.Scale < 0)
                    col.DataType.Scale = 10;
            }
        }, null);
    }
    #endregion

    #region + Table Column Comments +---------------
    public override string ColumnCommentSql(QualifiedName tableName, string columnName, string comment) => $"COMMENT ON COLUMN {Expanded(tableName)}.{Expanded(columnName)} IS '{Escape(comment)}'";
    #endregion

    #region + Table Indexes +-----------------------
    public override void FetchAllIndexesAtOnce()
    {
        // Every table is cleared first because the unfiltered FetchIndexes adds indexes to all
        // tables.
        Tables.ForEach(static a => a.ClearIndexes());
        FetchIndexes();
    }

    public override void FetchSingleTableIndexes(Table tableFilter)
    {
        tableFilter.ClearIndexes();
        FetchIndexes(tableFilter.Name);
    }

    /// <summary>
    /// Gathers index rows from up to four dictionary queries into in-memory lists and joins them
    /// with LINQ, because which views and columns can be queried depends on the server version.
    /// </summary>
    private void FetchIndexes(QualifiedName? filterTableName = null)
    {
        UseDictionaryObject useDictObj;

        // Major version 8 and below read only all_indexes and all_ind_columns. Versions 9 to 12.1
        // add all_ind_expressions and the descend column. 12.2 and later also read
        // collated_column_id and all_tab_columns.
        if (MajorVersion <= 8)
        {
            useDictObj = UseDictionaryObject.NoExtraObjects;
        }
        else if (!VersionAtLeast("12.2"))
        {
            useDictObj = UseDictionaryObject.Version12;
        }
        else
        {
            useDictObj = UseDictionaryObject.VersionLatest;
        }

        // When a column cannot be queried on this server, a constant under the same alias is
        // selected instead, so the row reader below works for every version.
        string columnSortKeyColumn = useDictObj.HasFlag(UseDictionaryObject.AllIndColumnsCollatedColumnId)
            ? "ic.collated_column_id"
            : "0 as collated_column_id";

        string colAscOrDesc = useDictObj.HasFlag(UseDictionaryObject.AllIndColumnsDescend)
            ? "ic.descend"
            : "null as descend";

        string indexesSql = $"""
                             SELECT table_owner, table_name, index_name, uniqueness, owner
                             FROM all_indexes
                             WHERE 1=1 {OwnerWhereFor("table_owner")} {GetTableFilterSql(filterTableName, "table_name", "table_owner")}
                             """;

        string indexColumnsSql = $"""
                                  SELECT ic.column_name, ic.column_position, {colAscOrDesc}, ic.index_owner, ic.index_name, ic.table_owner, ic.table_name,
                                         {columnSortKeyColumn}
                                  FROM all_ind_columns ic
                                  WHERE 1=1 {OwnerWhereFor("table_owner")} {GetTableFilterSql(filterTableName, "table_name", "table_owner")}
                                  """;

        string tabColumnsSql = $"""
                                SELECT column_name, owner, table_name, column_id
                                FROM all_tab_columns
                                WHERE 1=1 {OwnerWhereFor("owner")} {GetTableFilterSql(filterTableName, "table_name", "owner")}
                                """;

        string expressionsSql = $"""
                                 SELECT column_expression, table_owner, table_name, index_name, column_position
                                 FROM all_ind_expressions
                                 WHERE 1=1 {OwnerWhereFor("table_owner")} {GetTableFilterSql(filterTableName, "table_name", "table_owner")}
                                 """;

        var tableIndexes = new List<(string TableOwner, string TableName, string IndexName, bool UniquenessRequired, string IndexOwner)>();
        var tableIndexColumns =
            new List<(string ColumnName, int ColumnPosition, bool Descending, string IndexOwner, string IndexName, string TableOwner, string TableName, int CollatedPosition)>();
        var tableAllTabColumns = new List<(string ColumnName, string Owner, string TableName, int ColumnId)>();
        var tableIndexExprs = new List<(string? Definition, string TableOwner, string TableName, string IndexName, int ColumnPosition)>();

        ProcessRecordsSafe(indexesSql, row =>
        {
            string tableOwner = row["table_owner"].ToString()!;
            string tableName = row["table_name"].ToString()!;
            string indexName = row["index_name"].ToString()!;
            bool uniquenessRequired = row["uniqueness"].ToString() == "UNIQUE";
            string indexOwner = row["OWNER"].ToString()!;

            tableIndexes.Add(new(tableOwner, tableName, indexName, uniquenessRequired, indexOwner));
        });

        // Without indexes there is nothing to attach columns to, so the other three queries are
        // skipped.
        if (tableIndexes.Count == 0) return;

        ProcessRecordsSafe(indexColumnsSql, row =>
        {
            string colName = row["column_name"].ToString()!;
            int columnPosition = Convert.ToInt32(row["column_position"]);
            // On servers without the descend column the constant null gives an empty string, so
            // every column is read as ascending.
            bool descending = row["descend"].ToString() == "DESC";
            string indexOwner = row["index_owner"].ToString()!;
            string indexName = row["index_name"].ToString()!;
            string tableOwner = row["table_owner"].ToString()!;
            string tableName = row["table_name"].ToString()!;
            // A null becomes -1. Like the constant 0 used on older servers, it matches no
            // column_id, since column ids start at 1, so the join below falls back to the
            // all_ind_columns name.
            int storedCollatedColumnId = row["collated_column_id"].ToNullableInteger() ?? -1;

            tableIndexColumns.Add((colName, columnPosition, descending, indexOwner, indexName, tableOwner, tableName, storedCollatedColumnId));
        });

        if (useDictObj.HasFlag(UseDictionaryObject.AllTabColumns))
        {
            ProcessRecordsSafe(tabColumnsSql, row =>
            {
                string colName = row["column_name"].ToString()!;
                string owner = row["OWNER"].ToString()!;
                string tableName = row["table_name"].ToString()!;
                int columnId = Convert.ToInt32(row["column_id"]);

                tableAllTabColumns.Add(new(colName, owner, tableName, columnId));
            });
        }

        if (useDictObj.HasFlag(UseDictionaryObject.AllIndExpressions))
        {
            ProcessRecordsSafe(expressionsSql, row =>
            {
                // Enclosing double quotes are trimmed, so an expression that is only a quoted
                // column name reads as the bare name.
                string? colExpr = row["column_expression"].ToNullableString()?.Trim('"');
                string tableOwner = row["table_owner"].ToString()!;
                string tableName = row["table_name"].ToString()!;
                string indexName = row["index_name"].ToString()!;
                int columnPosition = Convert.ToInt32(row["column_position"]);

                tableIndexExprs.Add(new(colExpr, tableOwner, tableName, indexName, columnPosition));
            });
        }

        // For function-based index columns the expression replaces the column name
        var allIndexCols = from id in tableIndexes
                           join co in tableIndexColumns on (id.IndexName, id.IndexOwner) equals (co.IndexName, co.IndexOwner) into indexColumns
                           from col in indexColumns.DefaultIfEmpty()
                           join al in tableAllTabColumns on (col.TableOwner, col.TableName, col.CollatedPosition) equals (al.Owner, al.TableName, al.ColumnId) into tabColumns
                           from tabCol in tabColumns.DefaultIfEmpty()
                           join ie in tableIndexExprs on (col.TableOwner, col.TableName, col.IndexName, col.ColumnPosition) equals (ie.TableOwner, ie.TableName, ie.IndexName, ie.ColumnPosition) into expressions
                           from expr in expressions.DefaultIfEmpty()
                           let colExpr = expr.Definition
                           let columnName = tabCol.ColumnName.HasContent() ? tabCol.ColumnName : col.ColumnName
                           let finalName = colExpr.HasContent() ? colExpr : columnName
                           orderby id.TableOwner, id.TableName, id.IndexName, col.ColumnPosition
                           select (id.TableOwner, id.TableName, id.IndexName, id.UniquenessRequired, ColName: finalName, col.ColumnPosition, col.Descending);

        Table? currTable = null;

        // The query above uses left joins through DefaultIfEmpty, so an index keeps its rows even
        // without a matching column, table column or expression; missing tuples arrive with
        // default field values. Rows are ordered by table, index and column position, so each
        // index receives its columns in key order.
        foreach (var row in allIndexCols)
        {
            try
            {
                string colName = row.ColName!;
                var tableName = new QualifiedName(row.TableOwner, row.TableName);
                if (!SetTableForFetch(tableName, ref currTable, $" no index '{row.IndexName}'"))
                    continue;

                var index = currTable!.GetOrAddIndex(row.IndexName);

                // An index already marked primary keeps that type and is not changed to unique.
                if (row.UniquenessRequired && !index.IsPrimary)
                    index.Type = IndexType.Unique;

                index.AddColumn(colName, row.Descending ? IndexDirection.Descending : IndexDirection.Ascending);
            }
            catch (Exception e)
            {
                // A failing row is logged and only that column is lost; the loop goes on with the
                // next row.
                Util.Helper.DebugLog(e, null, "Index not added");
            }
        }
    }

    /// <summary>
    /// Adds one entry per row of all_ind_columns, so an index with three columns adds three entries
    /// with the same index name.
    /// </summary>
    public override TableIndexInfo[] FetchAllIndexes()
    {
        IndexInfos.Clear();

        string ownerPredicate = OwnerWhereFor("aic.table_owner");

        string sql = $"""
                      SELECT aic.index_name, aic.table_name, aic.table_owner 
                      FROM all_ind_columns aic 
                      WHERE 1=1 {ownerPredicate}
                      """;

        ProcessRecordsSafe(sql, AddIndexInfo);
        return IndexInfos.ToArray();
    }

    public bool DropAllTableIndexes(QualifiedName name)
    {
        // An anonymous PL/SQL block drops the table's indexes one at a time with execute
        // immediate. Owner and table name are uppercased before the lookup in all_indexes.
        var sql = $"""
                   begin
                       for cur_rec in
                           (select * from all_indexes where table_owner = '{Escape(name.Parent.ToUpperInvariant())}' and table_name = '{Escape(name.Name.ToUpperInvariant())}')
                           loop
                               execute immediate ('drop index ' || cur_rec.index_name);
                           end loop;
                   end;
                   """;

        try
        {
            // If a drop raises an error, it is logged and false is returned. Indexes dropped
            // before the error are already gone, because DDL in Oracle commits as it runs.
            ExecuteSql(sql, 30);
            return true;
        }
        catch (Exception exc)
        {
            Util.Helper.DebugLog(exc, null, "DROP ALL INDEXES: ");
            return false;
        }
    }

    #endregion

    #region + Table Constraints +--------------------
    public override void FetchSingleTableConstraints(Table table)
    {
        table.ClearConstraints();
        FetchConstraints(table.Name);
    }

    public override void FetchAllConstraintsAtOnce()
    {
        Tables.ForEach(static a => a.ClearConstraints());
        FetchConstraints();
    }

    /// <summary>
    /// Runs in two passes. The first reads primary and unique keys and records each key's index
    /// under the constraint name. The second reads foreign keys and pairs their columns with the
    /// columns of the referenced key's index. Indexes must already be loaded, because keys find
    /// their index by name.
    /// </summary>
    public void FetchConstraints(QualifiedName? tableNameFilter = null)
    {
        // Servers of major version 8 and below have no index_name in all_constraints, so the
        // constraint name is used as the index name.
        string indexNameColumn = MajorVersion <= 8 ? "constraint_name" : "index_name";
        string sql = $"""
                      SELECT owner, table_name, constraint_name, constraint_type, {indexNameColumn} as index_name
                      FROM all_constraints
                      WHERE constraint_type IN ('P', 'U') {OwnerWhereFor("owner")} {TableFilter(tableNameFilter, "owner", "table_name")}
                      ORDER BY owner, table_name
                      """;

        // Maps a key constraint name to its index. It is filled in the first pass and read in the
        // foreign-key pass of the same call.
        var tableIndexes = new Dictionary<string, Meta.Model.Index>();
        Table? currTable = null;
        Meta.Model.Constraint? currConstraint = null;

        ProcessRecordsSafe(sql, row =>
        {
            string tableOwner = (string)row["OWNER"],
                tableName = (string)row["TABLE_NAME"],
                constraintName = (string)row["CONSTRAINT_NAME"],
                type = row["CONSTRAINT_TYPE"].ToString()!,
                indexName = row["INDEX_NAME"].ToString()!;
            var tableNameQualifiedName = new QualifiedName(tableOwner, tableName);
            if (!SetTableForFetch(tableNameQualifiedName, ref currTable, $" constraint '{constraintName}'"))
                return;
            var constraintType = type == "P" ? ConstraintType.PrimaryKey : ConstraintType.Unique;
            currConstraint = currTable!.AddConstraint(constraintName);
            currConstraint.Type = constraintType;

            // The matched index is retyped as Primary or Unique. Without a matching index only a
            // debug message is written, and the key is not recorded for foreign keys.
            var currIndex = currTable.FindIndex(indexName);
            if (currIndex is not null)
            {
                currIndex.Type = currConstraint.Type == ConstraintType.PrimaryKey ? IndexType.Primary : IndexType.Unique;
                // The key is the bare constraint name, so TryAdd keeps the first index when the
                // same name appears again under another owner.
                tableIndexes.TryAdd(constraintName, currIndex);
            }
            else
                Util.Helper.DebugLog("Adding index deferred", $"Constraint {constraintName}: no index {indexName} exists!", null);
        }, null);


        if (MajorVersion > 8)
        {
            sql = $"""
                   SELECT cons.owner, cons.table_name, cons.constraint_name, loc.column_name, loc.position AS constraint_position,
                          rem.owner AS ref_owner, rem.table_name AS ref_table_name, cons.r_constraint_name, cons.delete_rule
                   FROM all_constraints cons
                   JOIN all_cons_columns loc ON loc.owner = cons.owner AND loc.constraint_name = cons.constraint_name
                   JOIN all_constraints rem ON rem.owner = cons.r_owner AND rem.constraint_name = cons.r_constraint_name
                   WHERE cons.constraint_type = 'R' {OwnerWhereFor("cons.owner")} {TableFilter(tableNameFilter, "cons.owner", "cons.table_name")}
                   ORDER BY cons.owner, cons.table_name, cons.constraint_name, loc.position
                   """;
        }
        else
        {
            sql = $"""
                   SELECT cons.owner, cons.table_name, cons.constraint_name, loc.column_name, loc.position AS constraint_position,
                          rem.owner AS ref_owner, rem.table_name AS ref_table_name, cons.r_constraint_name, cons.delete_rule
                   FROM all_constraints cons, all_cons_columns loc, all_constraints rem
                   WHERE loc.owner = cons.owner AND loc.constraint_name = cons.constraint_name
                     AND rem.owner = cons.r_owner AND rem.constraint_name = cons.r_constraint_name
                     AND cons.constraint_type = 'R' {OwnerWhereFor("cons.owner")} {TableFilter(tableNameFilter, "cons.owner", "loc.table_name")}
                   ORDER BY cons.owner, cons.table_name, cons.constraint_name, loc.position
                   """;
        }

        ProcessRecordsSafe(sql, row =>
        {
            string tableOwner = row["OWNER"].ToString()!,
                tableName = row["TABLE_NAME"].ToString()!,
                constraintName = row["CONSTRAINT_NAME"].ToString()!;
            // CONSTRAINT_POSITION is 1-based. Position 2 of a foreign key that references a key
            // index on (A, B) is paired with column B.
            int colIndex = row["CONSTRAINT_POSITION"].ToInteger();
            string foreignTableOwner = row["REF_OWNER"].ToString()!,
                foreignTableName = row["REF_TABLE_NAME"].ToString()!;
            string? referencedConstraintName = row["R_CONSTRAINT_NAME"].ToString();
            string foreignKeyName = (string)row["COLUMN_NAME"],
                fkActionDelete = row["DELETE_RULE"].ToString()!;

            var tableNameFk = new QualifiedName(tableOwner, tableName);
            if (!SetTableForFetch(tableNameFk, ref currTable, $" FOREIGN KEY '{constraintName}'"))
                return;
            // A referenced key that was not read in this call's first pass leaves the foreign-key
            // column out and logs a message. One case is a key on another table when only a single
            // table is fetched.
            if (referencedConstraintName != null && tableIndexes.TryGetValue(referencedConstraintName, out var currIndex))
            {
                // A foreign key with more columns than the referenced index has its extra
                // positions logged instead of added.
                if (colIndex <= currIndex.Columns.Length)
                {
                    currConstraint = currTable!.GetOrAddConstraint(constraintName);
                    currConstraint.Type = ConstraintType.ForeignKey;
                    currConstraint.ForeignTableName = new(foreignTableOwner, foreignTableName);
                    currConstraint.DeleteAction = Meta.Model.Constraint.ParseForeignKeyAction(fkActionDelete);
                    currConstraint.AddFkColumn(foreignKeyName, currIndex.Columns[colIndex - 1].Name);
                }
                else
                {
                    Util.Helper.DebugLog("Adding index deferred", $"FOREIGN KEY {constraintName} of {currTable!.Name} has more columns than index {currIndex.Name}!", null);
                }
            }
            else
            {
                Util.Helper.DebugLog("Adding index deferred", $"FOREIGN KEY {constraintName}: no constraint {referencedConstraintName} exists!", null);
            }
        });
    }

    /// <summary>
    /// Collects only the table, the referenced table and the constraint name of each foreign key,
    /// without columns, and returns them as a new array.
    /// </summary>
    public override TableFkInfo[] FetchAllForeignKeys()
    {
        FkInfos.Clear();

        string sql = MajorVersion <= 8
            ? """
              SELECT cons.owner, cons.table_name, rem.owner AS ref_owner, rem.table_name AS ref_table_name, cons.constraint_name
              FROM all_constraints cons, all_constraints rem
              WHERE rem.owner = cons.r_owner AND rem.constraint_name = cons.r_constraint_name AND cons.constraint_type = 'R'
              """ + OwnerWhereFor("cons.owner")
            : """
              SELECT cons.owner, cons.table_name, rem.owner AS ref_owner, rem.table_name AS ref_table_name, cons.constraint_name
              FROM all_constraints cons
              JOIN all_constraints rem ON rem.owner = cons.r_owner AND rem.constraint_name = cons.r_constraint_name
              WHERE cons.constraint_type = 'R'
              """ + OwnerWhereFor("cons.owner");

        ProcessRecordsSafe(sql, row =>
        {
            string tableOwner = row["OWNER"].ToString()!;
            string tableName = row["TABLE_NAME"].ToString()!;
            string foreignTableOwner = row["REF_OWNER"].ToString()!;
            string foreignTableName = row["REF_TABLE_NAME"].ToString()!;
            string constraintName = row["CONSTRAINT_NAME"].ToString()!;
            var tableNameFk = new QualifiedName(tableOwner, tableName);
            var foreignTableNameFk = new QualifiedName(foreignTableOwner, foreignTableName);
            // The constraint name is parsed with the engine's comparison mode; the table names are
            // built from owner and name as read.
            var constraintNameFk = new QualifiedName(constraintName, NameComparisonMode);
            var fkInfo = new TableFkInfo
                {
                    ConstraintName = constraintNameFk,
                    TableName = tableNameFk,
                    ForeignTableName = foreignTableNameFk
                }
                ;
            FkInfos.Add(fkInfo);
        });
        return FkInfos.ToArray();
    }
    #endregion

    #region + Table Triggers +-----------------------
    private void FetchTriggers()
    {
        // Triggers are cleared and rebuilt from all_triggers; AddTriggerRecord composes a CREATE
        // OR REPLACE TRIGGER definition for each row.
        ClearTriggers();

        string sql = $"""
                      SELECT trg.owner, trg.trigger_name, trg.table_owner, trg.table_name, trg.status, trg.trigger_type, trg.triggering_event, trg.trigger_body
                      FROM all_triggers trg
                      WHERE 1=1 {OwnerWhereFor("trg.owner")}
                      ORDER BY trg.owner, trg.trigger_name
                      """;

        ProcessRecordsSafe(sql, AddTriggerRecord);
    }

    public override void DisableTableTriggers(QualifiedName tableName) => ExecuteSql("ALTER TABLE " + Expanded(tableName) + " DISABLE ALL TRIGGERS");

    public override void EnableTableTriggers(QualifiedName tableName) => ExecuteSql("ALTER TABLE " + Expanded(tableName) + " ENABLE ALL TRIGGERS");
    #endregion

    #region Sequences ----------------------------
    public OracleSequence[] Sequences => sequences.Values.ToArray();

    public void AddSequence(OracleSequence seq)
    {
        // A null sequence is rejected with an exception; a duplicate name throws from
        // Dictionary.Add.
        if (seq is null) throw new Exception("Sequence is null!");
        sequences.Add(seq.Name, seq);
    }

    // ReSharper disable once MemberCanBePrivate.Global
    public OracleSequence AddSequence(QualifiedName pName, int min, int max, int inc, bool cycle, bool order, int cache, string ddl)
    {
        var seq = new OracleSequence(pName, min, max, inc, cycle, order, cache, ddl);
        sequences.Add(pName, seq);
        return seq;
    }

    /// <summary>
    /// Reads the sequences synchronously and returns a completed task. Each sequence is registered
    /// twice: as a plain Sequence in the base list and as an OracleSequence that carries the
    /// rebuilt DDL.
    /// </summary>
    public override Task FetchSequences()
    {
        sequences.Clear();

        string sql = "select * from all_sequences where 1=1" + OwnerWhereFor("sequence_owner");
        using var reader = GetReader(sql, 0);

        while (reader.Read())
        {
            var name = new QualifiedName((string)reader["SEQUENCE_OWNER"], (string)reader["SEQUENCE_NAME"]);
            // Limits and increment are read as decimal because Oracle sequence bounds can exceed
            // the 64-bit integer range.
            decimal min = Convert.ToDecimal(reader["MIN_VALUE"]);
            decimal max = Convert.ToDecimal(reader["MAX_VALUE"]);
            decimal inc = Convert.ToDecimal(reader["INCREMENT_BY"]);
            int cache = Convert.ToInt32(reader["CACHE_SIZE"]);
            bool cycle = Util.Helper.AsString(reader["CYCLE_FLAG"]) != "N";
            string cycleVerb = cycle ? "CYCLE" : "NOCYCLE";
            bool order = Util.Helper.AsString(reader["ORDER_FLAG"]) != "N";
            string orderVerb = order ? "ORDER" : "NOORDER";

            // A cache size of 0 becomes NOCACHE; any other size is written as CACHE n, for example
            // CACHE 20.
            string cacheVerb = cache != 0 ? $"CACHE {cache}" : "NOCACHE";

            // START WITH reuses MINVALUE rather than the last number handed out, so the generated
            // DDL starts the sequence at its minimum.
            string ddl = $"CREATE SEQUENCE {name.DoubleQuoteExpanded()} START WITH {min} INCREMENT BY {inc} MINVALUE {min} MAXVALUE {max} {cacheVerb} {cycleVerb} {orderVerb}";

            SequenceAdd(new Sequence(name));
            var seq = new OracleSequence(name, min, max, inc, cycle, order, cache, ddl);
            sequences.Add(name, seq);
        }

        return Task.CompletedTask;
    }

    public string DropSequenceDdl(QualifiedName packName) => $"drop sequence {Expanded(packName)}";
    #endregion

    #region Packages -----------------------------
    public Synonym[] Synonyms => synonyms.Values.ToArray();
    public OraclePackageHeader[] PackageHeaders => packageHeaders.Values.ToArray();
    public OraclePackageBody[] PackageBodies => packageBodies.Values.ToArray();


    /// <summary>
    /// Scans all bodies with QualifiedName.Is instead of using a dictionary lookup, so the
    /// comparison rules of Is decide which body matches.
    /// </summary>
    public OraclePackageBody? FindPackageBody(QualifiedName bodyName)
    {
        var bodyNameFound = bodyName;
        return packageBodies.Values.FirstOrDefault(a => bodyNameFound.Is(a.Name));
    }

    public string DropPackageDdl(QualifiedName packName) => $"drop package {Expanded(packName)}";
    public string DropPackageBodyDdl(QualifiedName packName) => $"drop package body {Expanded(packName)}";
    #endregion

    #region Functions and Procedures -------------

    public override Task FetchProceduresDdl() => FetchRoutinesDdl();

    public override Task FetchFunctionsDdl() => FetchRoutinesDdl();

    public override Task FetchTriggersDdl()
    {
        FetchTriggers();
        return Task.CompletedTask;
    }

    private Task FetchRoutinesDdl()
    {
        // Returns without loading when any procedure or function is already present. This
        // way procedure and function fetches share one read of all_source.
        if ((Metadata.ProcedureCount + Metadata.FunctionCount) != 0)
            return Task.CompletedTask;

        return FetchRoutinesDdlSafe();
    }

    /// <summary>
    /// all_source stores each object as numbered lines. Rows are ordered by type, owner, name and
    /// line, so all lines of one object arrive together and in order, and they are concatenated
    /// into one DDL text.
    /// </summary>
    private async Task FetchRoutinesDdlSafe()
    {
        // Package dictionaries and the base procedure and function lists are cleared first, so
        // this method can be called again without duplicate-key errors from AddPackage. The type
        // list is kept, so the collection types already read stay as they are.
        packageHeaders.Clear();
        packageBodies.Clear();

        ClearProcedures();
        ClearFunctions();

        string sql = $"""
                      SELECT * FROM all_source WHERE 1=1 {OwnerWhereFor("owner")} ORDER BY type, owner, name, line
                      """;

        var ddlBuilder = new StringBuilder();

        using var reader = await GetReaderAsync(sql, 0);

        QualifiedName? previousPackageName = null, packageName = null;
        string packageType = string.Empty, prevPackageType = string.Empty;

        while (reader.Read())
        {
            packageName = new((string)reader["Owner"], (string)reader["Name"]);
            packageType = (string)reader["Type"];

            // A change of name or type means the previous object is complete, so its buffered text
            // is stored before the new object's lines are appended. On the first row the buffer is
            // empty and AddPackage stores nothing.
            if (previousPackageName != packageName || !packageType.EqualsSimple(prevPackageType))
            {
                // add buffered DDL
                AddPackage(previousPackageName, prevPackageType, ddlBuilder);
            }

            // accumulate ddl
            ddlBuilder.Append(Util.Helper.AsString(reader["TEXT"]));
            prevPackageType = packageType;
            previousPackageName = packageName;
        }
        
        // Last package protection
        if (packageName != null)
        {
            AddPackage(packageName!, packageType, ddlBuilder);
        }
    }
    
    /// <summary>
    /// Turns one buffered object into a model entry chosen by its all_source type. The stored text
    /// begins with the object kind and name, so adding the CREATE prefix gives runnable DDL. Types
    /// not handled here, such as TYPE BODY, are dropped, and the buffer is cleared at the end
    /// either way.
    /// </summary>
    private void AddPackage(QualifiedName? previousPackageName, string previousPackageType, StringBuilder ddlBuilder)
    {
        if(ddlBuilder.Length == 0)
            return;
        
        string ddl = ddlBuilder.ToString();
        switch (previousPackageType)
        {
            case "PROCEDURE":
            {
                var entity = new Procedure(previousPackageName!)
                {
                    Definition = $"CREATE {ddl}"
                };
                AddProcedure(entity);
                break;
            }
            case "PACKAGE":
            {
                var headerEntity = new OraclePackageHeader
                {
                    Name = previousPackageName!, Ddl = $"CREATE {ddl}"
                };
                // Dictionary.Add throws if the same package name is stored twice.
                packageHeaders.Add(headerEntity.Name, headerEntity);
                break;
            }

            case "PACKAGE BODY":
            {
                var bodyEntity = new OraclePackageBody
                {
                    Name = previousPackageName!, Ddl = $"CREATE {ddl}"
                };
                packageBodies.Add(bodyEntity.Name, bodyEntity);
                break;
            }
            case "FUNCTION":
            {
                var entity = new Meta.Model.Function(previousPackageName!)
                {
                    Definition = $"CREATE {ddl}"
                };
                AddFunction(entity);
                break;
            }
            case "TYPE":
            {
                // Only the type's name is recorded, unless a collection type of that name is
                // already registered; its source text is discarded when the buffer is cleared.
                var entity = new UserDataType(previousPackageName!);
                if (UserDataTypeFind(entity.Name) is null)
                    AddUserDataType(entity);
                break;
            }
        }

        ddlBuilder.Length = 0;
    }
    #endregion

    #region Database Operation -------------------
    public override DbDataAdapter GetAdapter(string sql) => new OracleDataAdapter(sql, OraManagedConnection);

    public override DbCommandBuilder GetCommandBuilder(DbDataAdapter adapter) => new OracleCommandBuilder((OracleDataAdapter)adapter);

    /// <summary>
    /// Commands run on the shared connection; the default timeout is 30 seconds unless the caller
    /// gives another.
    /// </summary>
    public override DbCommand GetCommand(string sql, int timeout = 30) => new OracleCommand(sql, OraManagedConnection) { CommandTimeout = timeout };

    protected override DbParameter GetParameter(string name, ParameterDirection direction, ColumnType dataType, int size)
    {
        // The tool's column type is mapped to the Devart type through OracleManagedNativeDataType,
        // and the size is passed on unchanged.
        return new OracleParameter(name, OracleManagedNativeDataType(dataType), size)
        {
            Direction = direction
        };
    }

    public override DbParameter GetParameter(CommandParameter parameter)
    {
        var param = new OracleParameter(parameter.Name, parameter.Value);
        var nativeDbType = OracleManagedNativeDataType(parameter.Type);
        // AnyData is the mapper's fallback for unmapped types. In that case OracleDbType is left
        // unset and the driver infers it from the value.
        if (nativeDbType != OracleDbType.AnyData)
            param.OracleDbType = nativeDbType;
        return param;
    }

    /// <summary>
    /// Applies Oracle-specific conversions after the base sanitizing, then writes each value back
    /// into a copy of its parameter record with a with expression.
    /// </summary>
    public override CommandParameter[] GetSanitizedParameterVar(object?[] values, ColumnType[] types, bool[] notNulls)
    {
        var nativeValues = base.GetSanitizedParameterVar(values, types, notNulls);

        // Some value conversions are needed for Oracle
        for (int i = 0; i < nativeValues.Length; i++)
        {
            var paramInfo = nativeValues[i];
            var value = paramInfo.Value;
            var dataType = paramInfo.Type;

            switch (dataType)
            {
                // Guid.ToByteArray writes the first three fields little-endian, so the RAW bytes
                // are not in the order of the usual text form.
                case ColumnType.RAW_ora when value is Guid guid:
                    value = guid.ToByteArray();
                    break;

                // Must convert C# bool to 0/1 numeric
                case ColumnType.DECIMAL when value is bool boolValue:
                    value = boolValue ? 1 : 0;
                    break;

                // Only the time of day survives: a TimeSpan of 1 day and 02:03:04 becomes 02:03:04
                // on DateTime's minimum date, because Hours drops whole days.
                case ColumnType.DATETIME or ColumnType.TIMESTAMP when value is TimeSpan timeSpan:
                    value = new DateTime(1, 1, 1, timeSpan.Hours, timeSpan.Minutes, timeSpan.Seconds, timeSpan.Milliseconds, DateTimeKind.Unspecified);
                    break;

                // Invariant culture keeps the text independent of the machine's regional settings.
                case ColumnType.TEXT or ColumnType.NTEXT when value is DateTime dateTime:
                    value = dateTime.ToString(CultureInfo.InvariantCulture);
                    break;

                case ColumnType.INTERVAL_DAY_SECOND:
                    // Expects a TimeSpan; a null value stays null.
                    value = value != null ? new OracleIntervalDS((TimeSpan)value) : null;
                    break;

                case ColumnType.INTERVAL_YEAR_MONTH:
                    // The value is a total number of months, split into whole years and the
                    // remaining months: 30 gives 2 years and 6 months.
                    value = new OracleIntervalYM(Convert.ToInt32(Math.Floor(Convert.ToDouble(value) / 12)), Convert.ToInt32(Convert.ToInt64(value) % 12));
                    break;

                case ColumnType.XML:
                    var connection = (OracleConnection)NativeConnection;
                    string? xmlValue = value as string;
                    // A not-null XML value gets a single space instead of an empty document, and
                    // the value is wrapped in an OracleXml bound to this connection.
                    if (notNulls[i] && xmlValue.IsNullOrEmpty())
                        xmlValue = " ";
                    value = new OracleXml(xmlValue, connection); 
                    break;

                default:
                    // Oracle stores an empty string as NULL, so a not-null column would reject it;
                    // a single space is sent for DBNull or empty strings instead.
                    if (notNulls[i] && (value.IsDbNull() || value is string { Length: 0 }))
                    {
                        value = " ";
                    }
                    break;
            }

            nativeValues[i] = nativeValues[i] with { Value = value };
        }

        return nativeValues;
    }

    public override ICdcTarget GetCdcTarget(CdcTargetTableInfo[] tableInfos) => new OracleCdcTarget(this, tableInfos);

    public override string ProcedureCall(QualifiedName name, Parameter[] parameters)
    {
        // Builds an anonymous PL/SQL block from the parameter values as raw text, such as begin
        // name(1, 'x'); end;. Each Value therefore has to be written already as a SQL literal.
        string sql = "begin " + name.DoubleQuoteExpanded() + "(";
        sql += string.Join(", ", parameters.Select(static a => a.Value));
        sql += "); end;";

        return sql;
    }

    /// <summary>
    /// Array and dataset results are both read through TABLE(...), which needs the function to
    /// return a collection or pipelined rows. Scalar results are selected from dual. Parameter
    /// values are inserted as raw SQL text, as in ProcedureCall.
    /// </summary>
    public override string FunctionCall(QualifiedName name, Parameter[] parameters, bool returnsDataset, bool returnsArray = false)
    {
        string sql = name.DoubleQuoteExpanded() + "(";
        sql += string.Join(", ", parameters.Select(static a => a.Value));
        sql += ")";

        if (returnsArray)
        {
            return "select * from table(" + sql + ")"; // return value as table
        }

        if (returnsDataset)
        {
            return "select * from table(" + sql + ")"; // Function must return a row source
        }

        return "select " + sql + " from dual";
    }

    public override string FormatTriggerActivation(TriggerActivates[] activatesOn) => string.Join(" or ", activatesOn.Select(Trigger.StrActivates));

    /// <summary>
    /// dbms_output buffers messages only after enable has been called on this session;
    /// CollectMessages reads that buffer.
    /// </summary>
    public override void StartCollectingMessages() => ExecuteSql("begin dbms_output.enable(); end;");

    public override void StopCollectingMessages() => ExecuteSql("begin dbms_output.disable(); end;");

    /// <summary>
    /// Calls dbms_output.get_lines with an array output parameter and numlines as an in-out count.
    /// At most 16 lines are requested per call, and the procedure writes back how many it returned.
    /// </summary>
    public override string[]? CollectMessages()
    {
        var cmd = (OracleCommand)GetCommand("dbms_output.get_lines", 30);
        cmd.CommandType = CommandType.StoredProcedure;

        var lines = cmd.Parameters.Add("lines", OracleDbType.VarChar);
        lines.Direction = ParameterDirection.Output;

        var numLines = cmd.Parameters.Add("numlines", OracleDbType.Integer);
        numLines.Direction = ParameterDirection.InputOutput;
        numLines.Value = 16;

        // Sets the output array to hold 16 entries, matching the 16 lines requested through
        // numlines.
        lines.ArrayLength = 16;

        cmd.ExecuteNonQuery();

        var nativeLines = (OracleString[])cmd.Parameters["lines"].Value;
        if (nativeLines is null)
            return null;

        // Reading stops at the first null entry, so unfilled slots of the array are not returned
        // as lines.
        return nativeLines.TakeWhile(static a => !a.IsNull).Select(static a => a.ToString()).ToArray();
    }

    public override object GetValueTarget(object data, ColumnType columnType, bool notNull, int? precision = null)
    {
        // Follows the same empty-string rule as parameter sanitizing, limited to variable-width
        // text types. A SqlHierarchyId is passed on as its string form.
        if (notNull && columnType.IsTextVarWidth() && data is string text && text.IsNullOrEmpty())
            return " ";

        return data is SqlHierarchyId hierarchyId ? hierarchyId.ToString() : data;
    }

    public override IBulkLoader NewBulkLoader(BulkLoaderSettings settings) => new OracleBulkLoader(this, settings);

    public override string SqlExpressionColumnStringContent(string columnName, ColumnDataType columnDataType, bool targetNotNull, bool collate = false)
    {
        // Geometry and geography values are converted to text inside the SQL. Timestamps with time
        // zone are formatted with to_char, where FF6 gives six fractional digits and TZH the zone
        // hour offset.
        var txt = base.SqlExpressionColumnStringContent(columnName, columnDataType, targetNotNull, collate);
        txt = columnDataType.ColumnType switch
        {
            ColumnType.Unknown => txt,
            ColumnType.GEOMETRY => $"TO_UTF_8_TEXT({txt})", // Internal WKB format cannot be sent to consumer
            ColumnType.GEOGRAPHY => $"TO_UTF_8_TEXT({txt})",
            ColumnType.TIMESTAMP_WITH_TZ => $"to_char({txt},'YYYY-MM-DD HH24.MI.SS.FF6 TZH')",
            _ => txt
        };
        return txt;
    }

    public override Task FetchViewsDdl()
    {
        ClearViews();
        // Servers of major version 8 and below read only plain views. Newer ones add materialized
        // views through UNION ALL, and the MATERIALIZED column tells each row's kind.
        string sql = MajorVersion <= 8
            ? """
              SELECT owner, view_name AS TABLE_NAME, text AS TEXT_VC, 0 AS MATERIALIZED
              FROM all_views
              WHERE 1=1
              """ + OwnerWhereFor("owner") + " ORDER BY 1, 2"
            : $"""
               SELECT owner, view_name AS TABLE_NAME, text AS TEXT_VC, 0 AS MATERIALIZED
               FROM all_views
               WHERE 1=1{OwnerWhereFor("owner")}
               UNION ALL
               SELECT owner, mview_name AS TABLE_NAME, query AS TEXT_VC, 1 AS MATERIALIZED
               FROM all_mviews
               WHERE 1=1{OwnerWhereFor("owner")} ORDER BY 1, 2
               """;

        // These start at -1 and are filled by the second callback, which gets the reader. The row
        // callback then reads by ordinal instead of looking up column names on every row.
        int colOwnerOrd = -1,
            colNameOrd = -1,
            colTextOrd = -1,
            colMaterializedOrd = -1;

        return ProcessRecordsSafeAsync(sql, row =>
        {
            string? owner = row[colOwnerOrd].ToString(),
                name = row[colNameOrd].ToString();
            string? definition = row[colTextOrd].ToNullableString();
            bool isMaterialized = Convert.ToInt32(row[colMaterializedOrd]) == 1;
            var qualifiedName = new QualifiedName(owner, name);

            // Plain views get CREATE OR REPLACE VIEW and materialized views get CREATE
            // MATERIALIZED VIEW, with the stored query text after AS.
            string stateVerb = isMaterialized ? "MATERIALIZED VIEW" : "OR REPLACE VIEW";
            definition = $"CREATE {stateVerb} {qualifiedName.DoubleQuoteExpanded()} AS {definition}";

            var view = new View(qualifiedName)
            {
                Definition = definition, IsMaterialized = isMaterialized
            };
            AddView(view);
        }, reader =>
        {
            colOwnerOrd = reader.GetOrdinal("OWNER");
            colNameOrd = reader.GetOrdinal("TABLE_NAME");
            colTextOrd = reader.GetOrdinal("TEXT_VC");
            colMaterializedOrd = reader.GetOrdinal("MATERIALIZED");
        });
    }

    /// <summary>
    /// Builds INSERT INTO temp (cols) SELECT cols FROM work with the same column list on both
    /// sides, so values are copied column by column under the same names. Columns in skipColumns
    /// are left out of both lists.
    /// </summary>
    public string InsertData(QualifiedName tempName, TableColumn[] columns, QualifiedName wrkName, List<TableColumn> skipColumns)
    {
        var sql = new StringBuilder();

        sql.Append($"insert into {Expanded(tempName)} (");
        var cols = new StringBuilder();

        for (int idx = 0; idx < columns.Length; idx++)
        {
            if (skipColumns?.Contains(columns[idx]) == true) continue;

            if (cols.Length > 0)
                cols.Append(", ");
            cols.Append(Expanded(columns[idx].Name));
        }

        sql.Append(cols);
        sql.Append(") select ");
        sql.Append(cols);

        sql.Append($" from {Expanded(wrkName)}");

        return sql.ToString();
    }

    public bool CreateObject(QualifiedName name, string ddl, out CreationError[] errors)
    {
        var creationFails = new List<CreationError>();

        // Any exception from running the DDL becomes a single CreationError holding the exception
        // message, and false is returned.
        try
        {
            ExecuteSql(ddl);
        }
        catch(Exception exc)
        {
            var err = new CreationError
            {
                Text = exc.Message
            };

            creationFails.Add(err);
            errors = creationFails.ToArray();
            return false;
        }

        errors = [];
        return true;
    }

    /// <summary>
    /// An object counts as valid when all_tab_cols has a row for its uppercased owner and name.
    /// Otherwise the compile errors stored in all_errors for that owner and name are returned,
    /// ordered by type and sequence.
    /// </summary>
    public bool TestValidity(QualifiedName name, out CreationError[] errors)
    {
        var errorList = new List<CreationError>();
        var owner = name.Parent.ToUpperInvariant();
        var objName = name.Name.ToUpperInvariant();

        string sql = $"SELECT 1 FROM all_tab_cols WHERE owner = '{Escape(owner)}' AND table_name = '{Escape(objName)}'";

        bool tableExists = false;

        using (var reader = GetReader(sql, 0))
        {
            // Oracle names the column of SELECT 1 "1", so the value is read under that name.
            if (reader.Read())
                tableExists = reader["1"].ToString() == "1";
        }

        if (!tableExists)
        {
            sql = $"SELECT * FROM all_errors WHERE owner = '{Escape(owner)}' AND name = '{Escape(objName)}' ORDER BY TYPE, SEQUENCE";
            using var reader = GetReader(sql, 0);
            while (reader.Read())
            {
                var creationError = new CreationError
                {
                    Code = Convert.ToInt32(reader["ATTRIBUTE"]), Text = Util.Helper.AsString(reader["MESSAGE"]), Position = Convert.ToInt32(reader["POSITION"]), Line = Convert.ToInt32(reader["LINE"])
                };

                errorList.Add(creationError);
            }
        }

        errors = errorList.ToArray();

        return tableExists;
    }

    public override LoadMode OptimalLoadMode(IEnumerable<ColumnDataType> dataTypes)
    {
        // The sequence is materialized once, so the two Any calls below do not enumerate the
        // source twice.
        var columnDataTypes = dataTypes as ColumnDataType[] ?? dataTypes.ToArray();
        bool hasSpatial = columnDataTypes.Any(static a => a.ColumnType is ColumnType.GEOMETRY or ColumnType.GEOGRAPHY);

        // Rows without large-object columns are bulk loaded. With LOBs, tables that also have
        // spatial columns use single-row statements with literal values, because spatial types are
        // not parameterized (see UseParameterizedDml). Other LOB tables use single-row variable
        // binding.
        if (!columnDataTypes.Any(static a => a.ColumnType.IsLargeObject()))
            return LoadMode.Bulk;
  
        return hasSpatial ? LoadMode.SingleRowValues : LoadMode.SingleRowVarBinding;
    }

    /// <summary>
    /// Oracle placeholders are a colon and the index, so index 1 gives :1; the same text serves as
    /// the parameter name.
    /// </summary>
    public override string ParameterPlaceholder(int index) => $":{index}";

    public override string ParameterName(int index) => $":{index}";

    public override bool UseParameterizedDml(ColumnType type) => type is not (ColumnType.GEOMETRY or ColumnType.GEOGRAPHY);

    /// <summary>
    /// A BLOB written as a literal becomes hex text, two characters per byte. It counts as
    /// truncating when that text exceeds the engine's literal limit: 2001 bytes give 4002
    /// characters, which is too long when the limit is 4000.
    /// </summary>
    public override bool SqlValueTruncates(SimpleDataType dataType, object value)
    {
        if (dataType.Type == ColumnType.BLOB && !value.IsDbNull() && Engine is OracleEngine oracleEngine)
        {
            int hexLength = Util.Helper.AsBytes(value).Length * 2;
            return hexLength > oracleEngine.LiteralCharLimit;
        }

        return false;
    }
#endregion Database Operation -----------------


    #region nativeType
    /// <summary>
    /// Types without an entry return AnyData, which GetParameter(CommandParameter) treats as a sign
    /// to leave the type to the driver.
    /// </summary>
    public static OracleDbType OracleManagedNativeDataType(ColumnType type)
    {
        return type switch
        {
            ColumnType.BINARY => OracleDbType.Raw,
            ColumnType.BIT => OracleDbType.Int16,
            ColumnType.BLOB => OracleDbType.Blob,
            ColumnType.BOOLEAN => OracleDbType.Int16,
            ColumnType.CHAR => OracleDbType.Char,
            ColumnType.DATE => OracleDbType.Date,
            ColumnType.DATETIME => OracleDbType.Date,
            ColumnType.DATETIME2_mssql => OracleDbType.Date,
            ColumnType.DECIMAL => OracleDbType.Number,
            ColumnType.ENUM => OracleDbType.VarChar,
            ColumnType.FLOAT => OracleDbType.Float,
            ColumnType.DOUBLE => OracleDbType.Double,
            ColumnType.FLOAT_binprecision => OracleDbType.Double,
            ColumnType.TIMESPAN or ColumnType.INTERVAL => OracleDbType.Double,
            ColumnType.GUID => OracleDbType.Raw,
            ColumnType.IMAGE_mssql => OracleDbType.Blob,
            ColumnType.INTERVAL_YEAR_MONTH => OracleDbType.IntervalYM,
            ColumnType.INTERVAL_DAY_SECOND => OracleDbType.IntervalDS,
            ColumnType.LONG_ora => OracleDbType.Long,
            ColumnType.LONG_RAW_ora => OracleDbType.LongRaw,
            ColumnType.LONGBLOB_mysql => OracleDbType.Blob,
            ColumnType.LONGTEXT_mysql => OracleDbType.Clob,
            ColumnType.MEDIUMBLOB_mysql => OracleDbType.Blob,
            ColumnType.MEDIUMTEXT_mysql => OracleDbType.Clob,
            ColumnType.MONEY_FRAC2 => OracleDbType.Number,
            ColumnType.MONEY_FRAC4 => OracleDbType.Number,
            ColumnType.NCHAR => OracleDbType.Char,
            ColumnType.NTEXT => OracleDbType.Clob,
            ColumnType.NVARCHAR => OracleDbType.NVarChar,
            ColumnType.NVARCHARMAX_mssql => OracleDbType.Clob,
            ColumnType.RAW_ora => OracleDbType.Raw,
            ColumnType.ROWID_ora => OracleDbType.Char,
            ColumnType.UROWID_ora => OracleDbType.Char,
            ColumnType.SMALLDATETIME_mssql => OracleDbType.Date,
            ColumnType.SMALLMONEY_mssql => OracleDbType.Number,
            ColumnType.TEXT => OracleDbType.Clob,
            ColumnType.TIME => OracleDbType.Date,
            ColumnType.TIMESTAMP => OracleDbType.TimeStamp,
            ColumnType.TIMESTAMP_WITH_TZ => OracleDbType.TimeStampTZ,
            ColumnType.TIMESTAMP_BIN => OracleDbType.TimeStamp,
            ColumnType.TINYBLOB_mysql => OracleDbType.Blob,
            ColumnType.TINYTEXT_mysql => OracleDbType.Clob,
            ColumnType.CITEXT => OracleDbType.Clob,
            ColumnType.UI1 => OracleDbType.Int16,
            ColumnType.UI2 => OracleDbType.Integer,
            ColumnType.UI3 => OracleDbType.Integer,
            ColumnType.UI4 => OracleDbType.Integer,
            ColumnType.UI8 => OracleDbType.Int64,
            ColumnType.I1 => OracleDbType.Int16,
            ColumnType.I2 => OracleDbType.Int16,
            ColumnType.I3 => OracleDbType.Integer,
            ColumnType.I4 => OracleDbType.Integer,
            ColumnType.I8 => OracleDbType.Int64,
            ColumnType.VARBINARY => OracleDbType.Raw,
            ColumnType.VARBINARYMAX_mssql => OracleDbType.Blob,
            ColumnType.VARCHAR => OracleDbType.VarChar,
            ColumnType.VARCHARMAX_mssql => OracleDbType.Clob,
            ColumnType.XML => OracleDbType.Xml,
            ColumnType.YEAR => OracleDbType.Integer,
            ColumnType.VARBIT => OracleDbType.Raw,
            ColumnType.REFCURSOR => OracleDbType.Cursor,
            _ => OracleDbType.AnyData
        };
    }
    #endregion

    /// <summary>
    /// Fetches run in dependency order: user data types before columns so typed columns resolve,
    /// tables before columns, and indexes before constraints so keys can find their indexes. The
    /// callback is told each stage before it runs, and MetadataFetched becomes true only after
    /// every step has finished without an exception.
    /// </summary>
    public override async Task ReadMetadataAsync(Action<MetadataFetchStatus>? callback, CancellationToken token)
    {
        MetadataFetched = false;

        callback?.Invoke(new(this, MetadataFetchStage.UserDataType));
        FetchUserDataTypes();

        callback?.Invoke(new(this, MetadataFetchStage.Table));
        FetchTables(false);

        callback?.Invoke(new(this, MetadataFetchStage.Column));
        FetchAllTableColumnsAtOnce();

        callback?.Invoke(new(this, MetadataFetchStage.Index));
        FetchAllIndexesAtOnce();

        callback?.Invoke(new(this, MetadataFetchStage.Constraint));
        FetchAllConstraintsAtOnce();

        callback?.Invoke(new(this, MetadataFetchStage.View));
        await FetchViewsDdl();

        callback?.Invoke(new(this, MetadataFetchStage.Trigger));
        FetchTriggers();

        callback?.Invoke(new(this, MetadataFetchStage.Sequence));
        await FetchSequences();

        callback?.Invoke(new(this, MetadataFetchStage.Ddl));
        // Calls the Safe variant directly, so routines are reloaded even when procedures or
        // functions are already present.
        await FetchRoutinesDdlSafe();

        callback?.Invoke(new(this, true));
        MetadataFetched = true;
    }

    public override Task<Result<IDataReader>> ExecuteScriptReaderSafe(string sqlCommand, int timeout = 30, CancellationToken cancellation = default)
    {
        try
        {
            // OracleScript runs the script one statement at a time on the shared connection.
            var script = new OracleScript(sqlCommand, OraManagedConnection);

            IDataReader? reader = null;

            // Statements that produce no result columns are stepped over. The first reader that
            // has fields is returned.
            while (reader == null || reader.FieldCount == 0)
            {
                if (!script.ExecuteNext(out reader))
                    break;
            }

            return Result<IDataReader>.Success(reader ?? EmptyReader.Instance).ToTask();
        }
        catch (Exception exception)
        {
            FixConnection(exception, sqlCommand);
            return Result<IDataReader>.Failure(exception, "Oracle_error").ToTask();
        }
    }

    /// <summary>
    /// Runs the procedure with ExecuteNonQuery and copies output and input-output values back into
    /// the matching Parameter objects by name. No rows are returned, only an empty reader.
    /// </summary>
    public override async Task<IDataReader> GetProcedureReader(QualifiedName procName, Parameter[] parameters, int timeout = 30)
    {
        try
        {
            await using var cmd = GetCommand($"{Expanded(procName)}");
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.Transaction = (DbTransaction?)Transaction;

            foreach (var item in parameters)
            {
                // The data type's precision is used as the parameter size.
                var param = GetParameter(item.Name, item.Direction, item.DataType.ColumnType, item.DataType.Precision);
                param.Value = item.Value;
                cmd.Parameters.Add(param);
            }

            Logger.LogTrace(cmd.CommandText);

            // In dry-run mode the command text is logged and null is returned without running
            // anything.
            if (DryRun)
            {
                return null!;
            }

            _ = await cmd.ExecuteNonQueryAsync();
            foreach (var param in parameters.Where(static a => a.Direction is ParameterDirection.Output or ParameterDirection.InputOutput))
            {
                if (cmd.Parameters.Contains(param.Name))
                    param.OutputValue = cmd.Parameters[param.Name].Value;
            }

            return EmptyReader.Instance;
        }
        catch(Exception exc)
        {
            FixConnection(exc);
            throw;
        }
    }

    /// <summary>
    /// Only an OracleCursor value gives a data reader; any other value, including null, gives an
    /// empty reader.
    /// </summary>
    public override Task<IDataReader> GetCursorReader(object cursorValue, int timeout = 30)
    {
        try
        {
            if (cursorValue is OracleCursor cursor)
            {
                return Task.FromResult<IDataReader>(cursor.GetDataReader());
            }
        }
        catch(Exception exc)
        {
            FixConnection(exc);
            throw;
        }
        return Task.FromResult<IDataReader>(EmptyReader.Instance);
    }

    /// <summary>
    /// Without a ref cursor the text runs as a normal query. With one, the first column of the
    /// first row must hold an OracleCursor, whose reader is returned; any other result gives an
    /// empty reader.
    /// </summary>
    public override async Task<IDataReader> GetFunctionReader(string commandText, CommandParameter[] parameters, bool returnsRefCursor = false)
    {
        if (!returnsRefCursor)
        {
            return await GetReaderAsync(commandText, 30, parameters);
        }

        try
        {
            await using var cmd = GetCommand(commandText);
            cmd.Transaction = (DbTransaction?)Transaction;

            foreach (var item in parameters)
            {
                var param = GetParameter(item.Name, ParameterDirection.Input, item.Type, 0);
                param.Value = item.Value;
                cmd.Parameters.Add(param);
            }

            await using var reader = await cmd.ExecuteReaderAsync();
            
            if (await reader.ReadAsync() && reader.GetValue(0) is OracleCursor cursor)
            {
                return cursor.GetDataReader();
            }

            return EmptyReader.Instance;
        }
        catch(Exception exc)
        {
            FixConnection(exc);
            throw;
        }
    }

    /// <summary>
    /// Flags for the dictionary views and columns FetchIndexes may query. Each Version value
    /// combines the flags one range of server versions supports.
    /// </summary>
    [Flags]
    private enum UseDictionaryObject
    {
        NoExtraObjects = 1,
        AllTabColumns = 2,
        AllIndExpressions = 4,
        AllIndColumnsDescend = 8,
        AllIndColumnsCollatedColumnId = 16,
        VersionUpTo8 = NoExtraObjects,
        Version12 = AllIndExpressions | AllIndColumnsDescend,
        VersionLatest = AllTabColumns | AllIndExpressions | AllIndColumnsDescend | AllIndColumnsCollatedColumnId
    }
}
