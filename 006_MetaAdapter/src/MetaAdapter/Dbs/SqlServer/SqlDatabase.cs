/*
 * Reads a SQL Server database's schema into the shared model and writes DDL back out. Connecting
 * opens the server connection, reads the server version and compatibility level, and can enforce
 * an encrypted-schema check. ReadMetadataAsync then runs the fetch methods in a fixed order. Most
 * fetches choose between two queries by server major version; below 9 the query reads the older
 * catalog. Rows stream through readers into tables, columns, indexes, constraints, partitioning
 * and routines, and into local dictionaries for synonyms, rules, assemblies, files and roles.
 * Later fetches need earlier ones: columns look up user data types, constraints take key columns
 * from indexes, and parameters attach to procedures and functions already loaded.
 */
using Meta;
using Meta.Extensions;
using Meta.Interfaces;
using Meta.Model;
using Microsoft.Data.SqlClient;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlTypes;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using Util;
using Util.Extensions;
using static Util.Helper;
using Model = Meta.Model;

namespace MetaAdapter.Dbs.SqlServer
{
    public partial class SqlDatabase : ParsingDatabase, IDatabaseList
    {
        /// <summary>
        /// Column types that make OptimalLoadMode choose multi-row VALUES inserts instead of bulk
        /// loading, because a load that contains them is not sent as bulk.
        /// </summary>
        static readonly ColumnType[] spatialTypes;

        /// <summary>
        /// A static constructor runs once before any member of the class is used, so statementEnd
        /// and spatialTypes are set before any DDL is generated or any load mode is chosen.
        /// </summary>
        static SqlDatabase()
        {
            // statementEnd is appended to generated DDL. For one AppName value it is a GO batch
            // separator on its own line; otherwise it is null, which string interpolation and
            // concatenation render as nothing.
            statementEnd = Util.Helper.AppName == Util.AppName.Spectral ? $"{Environment.NewLine}GO{Environment.NewLine}" : null;
            spatialTypes = new[] { ColumnType.GEOMETRY, ColumnType.GEOGRAPHY };
        }
        /// <summary>
        /// Registers this engine's factories under EngineType.SQLServer: one builds a SqlDatabase
        /// from connection info, the other builds SqlColumn instances. Generic code can get a SQL
        /// Server database or column from those tables only after this has run.
        /// </summary>
        public static void Creator()
        {
            IDatabase.creators[EngineType.SQLServer] = (info) => new SqlDatabase(info, null, null);
            Model.TableColumn.Creator[EngineType.SQLServer] = (engine, name) => new SqlColumn(name, engine);
        }
        /// <summary>
        /// Capability flags read by the generic layer: this adapter can create an empty database,
        /// reads partitioning, reports approximate sizes for all tables in one query, reads the
        /// whole database's metadata in one pass, and handles user data types and computed columns.
        /// </summary>
        public override bool CanCreateBlankDatabase { get { return true; } }
        public override bool SupportsPartitions { get { return true; } }
        public override ApproximateTableSizesMode ApproximateTableSizesCapability => ApproximateTableSizesMode.AllTables;
        public override bool CanReadAllMetadataAtOnce => true;
        public override bool SupportsUserDataTypes { get { return true; } }
        public override bool SupportsComputedColumns { get { return true; } }
        /// <summary>
        /// The data adapter and the commands below all run on NativeConnection, so they share its
        /// open state and any info message subscription.
        /// </summary>
        public override DbDataAdapter GetAdapter(string sql)
        {
            return new Microsoft.Data.SqlClient.SqlDataAdapter(sql, NativeConnection);
        }
        /// <summary>
        /// Always throws, so callers must not ask this engine for a command builder.
        /// </summary>
        public override DbCommandBuilder GetCommandBuilder(DbDataAdapter adapter)
        {
            throw new NotImplementedException("SqlCommandBuilder.Constructor fails for SQL Server 2000.");
        }
        /// <summary>
        /// timeout is in seconds. The value 0, which many fetches below pass, lets the command wait
        /// without any limit.
        /// </summary>
        public override DbCommand GetCommand(string sql, int timeout = 30)
        {
            return new Microsoft.Data.SqlClient.SqlCommand(sql, NativeConnection) { CommandTimeout = timeout };
        }
        /// <summary>
        /// The model type goes through ToSqlDbType, so a type with no direct match is sent as
        /// NVarChar.
        /// </summary>
        public override DbParameter GetParameter(CommandParameter parameter)
        {
            return new Microsoft.Data.SqlClient.SqlParameter(parameter.Name, parameter.Value) { SqlDbType = ToSqlDbType(parameter.Type) };
        }

        /// <summary>
        /// Number of DML statements that the generic writer groups into one batch for this engine.
        /// </summary>
        public override int DmlBatchStatements
        {
            get { return 100; }
        }

        protected override DbParameter GetParameter(string name, ParameterDirection direction, ColumnType dataType, int size)
        {
            return new Microsoft.Data.SqlClient.SqlParameter(name, ToSqlDbType(dataType), size) { Direction = direction };
        }

        /// <summary>
        /// Maps the neutral column types to SqlDbType. Unsigned types move to the next wider signed
        /// type so their range fits; for example UI1 becomes SmallInt and UI2 becomes Int. Text and
        /// binary variants from other engines share one SQL Server type, and any type not listed
        /// becomes NVarChar.
        /// </summary>
        static SqlDbType ToSqlDbType(ColumnType type)
        {
            switch (type)
            {
                case ColumnType.I1: return SqlDbType.TinyInt;
                case ColumnType.UI1: return SqlDbType.SmallInt;
                case ColumnType.I2: return SqlDbType.SmallInt;
                case ColumnType.UI2: return SqlDbType.Int;
                case ColumnType.I3: return SqlDbType.Int;
                case ColumnType.UI3: return SqlDbType.Int;
                case ColumnType.I4: return SqlDbType.Int;
                case ColumnType.YEAR: return SqlDbType.BigInt;
                case ColumnType.UI4: return SqlDbType.BigInt;
                case ColumnType.I8: return SqlDbType.BigInt;
                case ColumnType.UI8: return SqlDbType.BigInt;
                case ColumnType.FLOAT: return SqlDbType.Float;
                // DOUBLE, TIMESPAN and INTERVAL all fall through to Float, so interval and
                // timespan values are sent as floating-point numbers.
                case ColumnType.DOUBLE:
                case ColumnType.TIMESPAN:
                case ColumnType.INTERVAL: return SqlDbType.Float;
                case ColumnType.DECIMAL: return SqlDbType.Decimal;
                case ColumnType.MONEY_FRAC4: return SqlDbType.Money;
                case ColumnType.SMALLMONEY_mssql: return SqlDbType.SmallMoney;
                case ColumnType.DATE: return SqlDbType.Date;
                case ColumnType.SMALLDATETIME_mssql: return SqlDbType.SmallDateTime;
                case ColumnType.DATETIME: return SqlDbType.DateTime;
                case ColumnType.DATETIME2_mssql: return SqlDbType.DateTime2;
                case ColumnType.TIMESTAMP_WITH_TZ: return SqlDbType.DateTimeOffset;
                case ColumnType.TIME: return SqlDbType.Time;
                case ColumnType.TIMESTAMP: return SqlDbType.Timestamp;
                case ColumnType.TIMESTAMP_BIN: return SqlDbType.Timestamp;
                case ColumnType.CHAR: return SqlDbType.Char;
                case ColumnType.NCHAR: return SqlDbType.NChar;
                // Row-id types from another engine are sent as fixed-length character data.
                case ColumnType.ROWID_ora: return SqlDbType.Char;
                case ColumnType.UROWID_ora: return SqlDbType.Char;
                case ColumnType.VARCHAR: return SqlDbType.VarChar;
                case ColumnType.ENUM: return SqlDbType.VarChar;
                case ColumnType.SET_mysql: return SqlDbType.VarChar;
                case ColumnType.NVARCHAR: return SqlDbType.NVarChar;
                case ColumnType.BIT: return SqlDbType.Bit;
                case ColumnType.BOOLEAN: return SqlDbType.Bit;
                case ColumnType.BINARY: return SqlDbType.Binary;
                case ColumnType.TINYBLOB_mysql: return SqlDbType.Binary;
                case ColumnType.BLOB: return SqlDbType.Binary;
                case ColumnType.MEDIUMBLOB_mysql: return SqlDbType.Binary;
                case ColumnType.LONGBLOB_mysql: return SqlDbType.Binary;
                case ColumnType.IMAGE_mssql: return SqlDbType.Binary;
                case ColumnType.RAW_ora: return SqlDbType.Binary;
                case ColumnType.LONG_RAW_ora: return SqlDbType.Binary;
                case ColumnType.VARBINARY: return SqlDbType.VarBinary;
                case ColumnType.VARBINARYMAX_mssql: return SqlDbType.VarBinary;
                case ColumnType.TEXT: return SqlDbType.Text;
                case ColumnType.TINYTEXT_mysql: return SqlDbType.Text;
                case ColumnType.MEDIUMTEXT_mysql: return SqlDbType.Text;
                case ColumnType.LONGTEXT_mysql: return SqlDbType.Text;
                // The MAX variable-length variants map to the Text and NText types, not to VarChar
                // or NVarChar.
                case ColumnType.VARCHARMAX_mssql: return SqlDbType.Text;
                case ColumnType.LONG_ora: return SqlDbType.Text;
                case ColumnType.NTEXT: return SqlDbType.NText;
                case ColumnType.NVARCHARMAX_mssql: return SqlDbType.NText;
                case ColumnType.GUID: return SqlDbType.UniqueIdentifier;
                case ColumnType.XML: return SqlDbType.Xml;
                case ColumnType.SQLVARIANT: return SqlDbType.Variant;
                // Covers every type not listed above, including the spatial and hierarchy types.
                default: return SqlDbType.NVarChar;
            }
        }
        /// <summary>
        /// Casts the parent server's shared connection to the SqlClient type. If that connection
        /// was opened with another provider, the cast throws InvalidCastException.
        /// </summary>
        public Microsoft.Data.SqlClient.SqlConnection NativeConnection => (Microsoft.Data.SqlClient.SqlConnection)ParentServer.Connection.DbConnection;
        /// <summary>
        /// The order of steps matters. The database is selected before Open. The version is parsed
        /// before MajorVersion chooses the compatibility-level query. ShouldFixConnection becomes
        /// true only at the very end, so an exception in any step leaves it false.
        /// </summary>
        public override void Connect()
        {
            ShouldFixConnection = false;
            ParentServer.Connection.UseDatabase(Name.Name);
            ParentServer.Connection.DbConnection.Open();
            ExecuteSqlSafe(StringResolver.GetString(1332396425), 30);
            string versionString = ExecuteScalar(StringResolver.GetString(1332396434), 30).ToString();
            // Only the first line of the version text is kept as NativeVersion. ParseVersionString
            // then cuts that line down to the version number itself.
            versionString = versionString.Lines()[0];
            ParentServer.NativeVersion = versionString;
            ParentServer.Version = ParseVersionString(versionString);
            // From major version 9 the query has the database name inserted between two resolved
            // fragments; older servers use a fixed query.
            string sqlStatement = ParentServer.MajorVersion >= 9
                ? StringResolver.GetString(1332397576) + Name.Name + StringResolver.GetString(1332342432)
                : StringResolver.GetString(1332396469);
            CompatibilityLevel = ExecuteScalar(sqlStatement, 30).ToInteger();
            Collation = ExecuteScalar($"select N'{Name.Name}';", 30).ToString();
            // Runs after Collation is set and is the last check in Connect. If it throws, the
            // connect aborts before ShouldFixConnection is set.
            EnforceEncryptedSchemaRestriction();
            ShouldFixConnection = true;
        }

        /// <summary>
        /// Applies only when the connection info is marked Encrypted, the engine is not
        /// FabricWarehouse and a database name is set. The query takes the maximum of a 0/1
        /// per-column flag, so it returns 1 when at least one column is encrypted. If the query
        /// succeeds and no column is encrypted, the method throws InvalidOperationException. If the
        /// query itself fails, the check is skipped.
        /// </summary>
        private void EnforceEncryptedSchemaRestriction()
        {
            if (Engine.Type != EngineType.FabricWarehouse && Info.Encrypted && Name.Name.HasContent())
            {
                // Synapse exposes column encryption through encryption_type instead of
                // is_encrypted, so it gets its own expression that turns a non-null value into 1.
                string alwaysEncryptedSql = Engine.Type == EngineType.Synapse
                    ? """
                      select max(cast(case when sc.encryption_type is not null then 1 else 0 end as int))
                      from sys.columns sc
                      """
                    : """
                      select max(cast(is_encrypted as int))
                      from sys.columns
                      """;
                var (result, value) = ExecuteScalarSafe(alwaysEncryptedSql, 30);
                bool ok = result.Ok;
                // MAX over no rows gives NULL, which reads as false here, so an empty column
                // catalog counts as not encrypted.
                bool schemaEncrypted = ok && value.ToNullableBoolean().GetValueOrDefault();
                if (ok && !schemaEncrypted)
                    throw new InvalidOperationException(StringResolver.GetString(1332397884));
            }
        }

        /// <summary>
        /// VersionAtLeast chooses between a resolved query and the inline one. The inline query
        /// lists only online databases that are not read-only.
        /// </summary>
        public virtual string DatabasesListSql => VersionAtLeast(StringResolver.GetString(1332398055)) ? StringResolver.GetString(1332397952) : """
                    select name
                    from sys.databases
                    where state_desc = N'ONLINE'
                        and is_read_only = 0
                """;

        /// <summary>
        /// Same resolved text that the version-gated choice uses on newer servers, offered as a
        /// fallback list query.
        /// </summary>
        public virtual string DatabasesListFallbackSql => StringResolver.GetString(1332397952);

        /// <summary>
        /// Builds the list of online, writable databases narrowed by edition. editionPredicate is
        /// placed right after the edition cast, so it must be a complete comparison with both
        /// operator and operand.
        /// </summary>
        protected static string DatabasesByEditionSql (string editionPredicate) => 
            $"""
            select name
            from sys.databases
            where state_desc = N'ONLINE'
                and is_read_only = 0
                and cast(databasepropertyex(name, 'Edition') as nvarchar(128))
                    {editionPredicate}
            """ + StringResolver.GetString(1332330969);

        /// <summary>
        /// Factory that GetDatabaseList uses to build the listing adapter; overriding it lets a
        /// derived engine list databases through its own type.
        /// </summary>
        public virtual IDatabaseList GetDatabase(ConnInfo connInfo)
        {
            return new SqlDatabase(connInfo, null, null);
        }
        /// <summary>
        /// Databases are listed from a fresh adapter whose database is cleared on the main info and
        /// on every engine-specific sub-info. This way the listing connection is not tied to the
        /// current database, whichever engine variant reads which sub-info.
        /// </summary>
        public virtual Task<string[]> GetDatabaseList()
        {
            ConnInfo defaultInfo = Info.Clone() with { Database = null};
            defaultInfo.FabricLakehouseConnInfo.Database = null;
            defaultInfo.FabricWarehouseConnInfo.Database = null;
            defaultInfo.SqlAzureConnInfo.Database = null;
            defaultInfo.AzureSqlHyperscaleConnInfo.Database = null;
            defaultInfo.SynapseConnInfo.Database = null;
            defaultInfo.FabricSqlConnInfo.Database = null;
            defaultInfo.SynapseServerlessConnInfo.Database = null;
            return IDatabaseList.GetDatabaseList(GetDatabase(defaultInfo));
        }
        /// <summary>
        /// Set by Connect from a scalar query and set again by FetchDatabaseInfo from the first
        /// result set.
        /// </summary>
        public int CompatibilityLevel { get; set; }
        /// <summary>
        /// Reads two result sets from one query: first the database row with owner, size, creation
        /// date, compatibility level and a property text that holds the collation, then one row per
        /// database file. NextResult moves from the first set to the second. filesList is cleared
        /// before the second set so a repeated fetch does not hit duplicate keys in AddFile.
        /// </summary>
        virtual protected void FetchDatabaseInfo()
        {
            string sqlStatement = StringResolver.GetString(1332397251) + Name.Name + StringResolver.GetString(1332342432);
            using (IDataReader reader = GetReader(sqlStatement, 30))
            {
                int start;
                while (reader.Read())
                {
                    Owner = AsString(reader["Owner"]);
                    Size = AsString(reader["Size"]);
                    CreationDate = AsString(reader["CreationDate"]);
                    string covalentString = AsString(reader["Version"]);
                    // The unboxing cast needs the column to come back as a byte; any other numeric
                    // type throws InvalidCastException.
                    byte compatLevel = (byte)reader["CompatibilityLevel"];
                    CompatibilityLevel = Convert.ToInt32(compatLevel);
                    // Collation is cut from the property text. It takes everything after the
                    // 10-character marker Collation= and then keeps only the part before the next
                    // comma. For example A=1, Collation=X_CI_AS, B=2 gives X_CI_AS.
                    start = covalentString.IndexOf("Collation=");
                    Collation = covalentString.Substring(start + 10);
                    start = Collation.IndexOf(',');
                    Collation = Collation.Substring(0, start);
                }
                reader.NextResult();
                filesList.Clear();
                while (reader.Read())
                {
                    string type = AsString(reader["type_desc"]);
                    string name = AsString(reader["name"]);
                    string file = AsString(reader["physical_name"]);
                    string size = AsString(reader["size"]);
                    string maxsize = AsString(reader["max_size"]);
                    string growth = AsString(reader["growth"]);
                    // Only rows and log files are registered, as data and log usage; rows with any
                    // other type_desc are skipped.
                    switch (type.ToLower())
                    {
                        case "rows":
                            AddFile(name, file, size, maxsize, growth, DbFileUsage.Data);
                            break;
                        case "log":
                            AddFile(name, file, size, maxsize, growth, DbFileUsage.Log);
                            break;
                    }
                }
            }
        }
        /// <summary>
        /// Creates the database over its own connection built from info, not over NativeConnection,
        /// so it works while the target database does not exist yet. Any error, whether from
        /// connecting or from the create statement, comes back as a failure ResultTuple instead of
        /// being thrown.
        /// </summary>
        public override async Task<ResultTuple> CreateDatabaseAsync(ConnInfo info, Action<(string started, string succeeded)>? callback = null)
        {
            string connStr = SqlServer.GetConnectionString(info.Server, info.SqlServerAuthenticationType, info.Username, info.Password, "SchemaToolApp", info.Port, 15);
            try
            {
                using (var mssqlNewConn = new Microsoft.Data.SqlClient.SqlConnection(connStr))
                {
                    // The database name goes through Expanded before it is placed in the create
                    // statement.
                    var ddlCmd = new Microsoft.Data.SqlClient.SqlCommand($"create database {Expanded(info.Database)}", mssqlNewConn);
                    mssqlNewConn.Open();
                    await ddlCmd.ExecuteNonQueryAsync();
                    mssqlNewConn.Close();
                }
                return ResultTuple.Success;
            }
            catch (Exception x)
            {
                return ResultTuple.Failure(x.Message, "Database {Database} could not be created.");
            }
        }
        public static string ParseVersionString(string ver)
        {
            ver = ver.Remove(0, ver.IndexOf(" - ") + 3).Trim();
            int p = ver.IndexOf('(');
            if (p >= 0)
                ver = ver.Remove(p, ver.Length - p);
            if (ver.Contains('\n'))
                ver = ver.Split('\n')[0].Trim();
            return ver.Trim();
        }
        /// <summary>
        /// Case sensitivity follows the collation name. Only an _CS suffix or an inner _CS_ part
        /// makes names case-sensitive, so X_CS_AS is sensitive and X_CI_AS is not. An empty
        /// collation, as before Connect sets one, gives case-insensitive comparison.
        /// </summary>
        public override IdentifierComparisonMode NameComparisonMode
        {
            get
            {
                if (!Collation.HasContent() || (!Collation.EndsWith("_CS") && !Collation.Contains("_CS_")))
                    return IdentifierComparisonMode.AlwaysInsensitive;
                else
                    return IdentifierComparisonMode.AlwaysSensitive;
            }
        }
        public override string DefaultSchema => "dbo";
        /// <summary>
        /// From major version 9 schemas come from one resolved query, on older servers from
        /// another; the inherited FetchSchemas overload does the reading.
        /// </summary>
        public override void FetchSchemas()
        {
            string sql = ParentServer.MajorVersion >= 9 ? StringResolver.GetString(1332397455) : StringResolver.GetString(1332397374);
            FetchSchemas(sql);
        }

        /// <summary>
        /// The expanded schema name is placed twice between resolved fragments, and statementEnd
        /// ends the text when it is set.
        /// </summary>
        public override string SchemaSql(string schema)
        {
            var schemaName = Expanded(schema);
            return StringResolver.GetString(1332398656) + schemaName
                + StringResolver.GetString(1332398620) + schemaName
                + StringResolver.GetString(1332398626) + statementEnd;
        }

        /// <summary>
        /// CREATE SCHEMA must be the only statement in its batch, so it is wrapped in EXEC behind
        /// an existence check. The check compares the raw name in an N'' literal, while the EXEC
        /// uses the expanded name.
        /// </summary>
        public override string CreateSchemaDdlIfNotExists(string schemaName)
        {
            return $"""
                if not exists (select * from sys.schemas where [name] = N'{schemaName}')
                	EXEC('create schema {Expanded(new QualifiedName(schemaName, false))}');
                """;
        }

        /// <summary>
        /// Schema-qualified names of the user-defined table types in the current database.
        /// </summary>
        public System.Collections.Generic.IReadOnlyList<QualifiedName> UserTableTypes => userTableTypes;

        /// <summary>
        /// Clears the user types, refreshes the list of table type names, then reads the alias and
        /// assembly types. From major version 9 the types come from sys.types with schema names;
        /// older servers use a resolved query and unqualified names. Each plain alias type also
        /// gets its CREATE TYPE text from UserDataTypeDdlCreate.
        /// </summary>
        public override void FetchUserDataTypes()
        {
            ClearUserDataTypes();

            FetchUserTableTypes();

            if (ParentServer.MajorVersion >= 9)
            {
                // Column ordinals, -1 until the reader callback below looks them up from the
                // result header. The record callback indexes by them, so it depends on that
                // callback having run first.
                int fieldTypeId = -1;
                int fieldMaxLength = -1;
                int fieldPrecision = -1;
                int fieldScale = -1;
                int fieldUserName = -1;
                int fieldName = -1;
                int fieldIsNullable = -1;
                int fieldUserTypeId = -1;
                int fieldIsAssemblyType = -1;

                ProcessRecordsSafe(
                    """
                    select
                        at.schema_id as schema_id,
                        s.name as schema_name,
                        at.name,
                        at.user_type_id,
                        at.system_type_id,
                        at.assembly_id,
                        at.user_type_id,
                        at.system_type_id,
                        at.is_nullable,
                        convert(int,at.max_length) as max_length,
                        at.precision,
                        at.scale,
                        case when f.name is null then 0 else 1 end as is_table_type
                    from sys.types at
                        join sys.schemas s on at.schema_id = s.schema_id
                        left join sys.table_types f on at.user_type_id = f.user_type_id
                        left join sys.assembly_types g
                            on g.user_type_id = at.user_type_id
                            and g.assembly_id = at.assembly_id
                    where is_user_defined = 1
                    order by schema_name, at.name
                    """,
                    (record) =>
                    {
                        string schemaName = record[fieldUserName].ToString().Trim();
                        string name = record[fieldName].ToString().Trim();
                        bool isAssemblyType = record[fieldIsAssemblyType].ToBoolean();
                        int systemType = record[fieldTypeId].ToInteger();
                        int userTypeId = record[fieldUserTypeId].ToInteger();
                        bool nullable = record[fieldIsNullable].ToBoolean();
                        int maxLength = record[fieldMaxLength].ToInteger();
                        int precision = record[fieldPrecision].ToInteger();
                        int scale = record[fieldScale].ToInteger();

                        QualifiedName fullTypeName = new QualifiedName(schemaName, name);
                        // Length prefers precision when it is positive and otherwise uses
                        // max_length in bytes. For example decimal(10,2) gives 10, an nvarchar(20)
                        // alias gives 40 bytes that are halved below to 20, and a MAX type gives
                        // -1.
                        int length = precision > 0 ? precision : maxLength;
                        if (isAssemblyType)
                        {
                            // Rows flagged this way are stored as AssemblyType with the computed
                            // length and scale -1, and get no DDL definition.
                            AddUserDataType(fullTypeName, ColumnType.AssemblyType, length, -1, nullable);
                        }
                        else
                        {
                            ColumnType colType = ParseTypes(systemType, userTypeId);
                            // A max_length of -1 marks a MAX type, which switches the
                            // variable-length types to their MAX variants; other types keep their
                            // type.
                            if (length == -1) //MAX types
                            {
                                colType = colType switch
                                {
                                    ColumnType.VARCHAR => ColumnType.VARCHARMAX_mssql,
                                    ColumnType.NVARCHAR => ColumnType.NVARCHARMAX_mssql,
                                    ColumnType.VARBINARY => ColumnType.VARBINARYMAX_mssql,
                                    _ => colType
                                };
                            }
                            else if (colType.IsTextMultiByte())
                            {
                                // Multi-byte text stores two bytes per character in max_length, so
                                // the byte count is halved to give characters.
                                length /= 2;
                            }
                            else if (colType is ColumnType.TIME or ColumnType.DATETIME2_mssql or ColumnType.TIMESTAMP_WITH_TZ)
                            {
                                // For time, datetime2 and datetimeoffset the fractional-second
                                // digits are kept in scale, so scale becomes the length;
                                // datetime2(3) gives 3.
                                length = scale;
                            }
                            ColumnDataTypeDef.FindDefinition(colType, DatabaseTypes.SqlServer);
                            // The type is registered before its DDL is built, because
                            // UserDataTypeDdlCreate reads the stored name, type, precision, scale
                            // and nullability.
                            Model.UserDataType userType = AddUserDataType(fullTypeName, colType, length, scale, nullable);
                            userType.Definition = UserDataTypeDdlCreate(userType);
                        }
                    },
                    reader =>
                    {
                        fieldTypeId = reader.GetOrdinal("system_type_id");
                        fieldMaxLength = reader.GetOrdinal("max_length");
                        fieldPrecision = reader.GetOrdinal("precision");
                        fieldScale = reader.GetOrdinal("scale");
                        fieldUserName = reader.GetOrdinal("schema_name");
                        fieldName = reader.GetOrdinal("name");
                        fieldIsNullable = reader.GetOrdinal("is_nullable");
                        fieldUserTypeId = reader.GetOrdinal(StringResolver.GetString(1332408836));
                        fieldIsAssemblyType = reader.GetOrdinal("is_table_type");
                    }
                );
            }
            else
            {
                // Older-server path. Names are unqualified. A null size_scale reads as 0, and
                // allow_nulls equal to 1 means nullable.
                using (IDataReader reader = GetReader(StringResolver.GetString(1332398087), 30))
                {
                    while (reader.Read())
                    {
                        string name = (string)reader["name"];
                        bool nullable = Convert.ToInt32(reader["allow_nulls"]) == 1;
                        // A length of 0 falls back to size_length; any other length is used as it
                        // is.
                        int length = Convert.ToInt32(reader["length"]) == 0 ? Convert.ToInt32(reader["size_length"]) : Convert.ToInt32(reader["length"]);
                        ColumnType type = ParseTypes(Convert.ToInt32(reader["systemType"]), Convert.ToInt32(reader["size_precision"]));
                        int scale = reader["size_scale"].IsDbNull() ? 0 : Convert.ToInt32(reader["size_scale"]);
                        ColumnDataTypeDef.FindDefinition(type, DatabaseTypes.SqlServer);
                        Model.UserDataType userType = AddUserDataType(new QualifiedName(name, false), type, length, scale, nullable);
                        userType.Definition = UserDataTypeDdlCreate(userType);
                    }
                }
            }
        }

        /// <summary>
        /// Queries the user-defined table types of the current database and caches their schema-qualified names in
        /// <see cref="userTableTypes"/>.
        /// </summary>
        private void FetchUserTableTypes()
        {
            // The list is cleared first, so below major version 10 it stays empty after the early
            // return.
            userTableTypes.Clear();
            if (ParentServer.MajorVersion < 10)
                return;

            int fieldSchemaName = -1;
            int fieldName = -1;
            ProcessRecordsSafe(
                StringResolver.GetString(1332398216),
                (record) =>
                {
                    // Both parts are trimmed before they form the schema-qualified entry.
                    string schemaName = record[fieldSchemaName].ToString().Trim();
                    string name = record[fieldName].ToString().Trim();
                    userTableTypes.Add(new QualifiedName(schemaName, name));
                },
                reader =>
                {
                    fieldSchemaName = reader.GetOrdinal("schema_name");
                    fieldName = reader.GetOrdinal("name");
                });
        }

        /// <summary>
        /// Builds CREATE TYPE text from resolved fragments: the expanded name twice, the data type
        /// text, a nullability keyword chosen by Nullable, a terminator and statementEnd.
        /// nameOverride replaces the stored name in the output. Array types use their element type;
        /// other types use SystemType with the stored Precision and Scale.
        /// </summary>
        public override string UserDataTypeDdlCreate(Model.UserDataType item, QualifiedName? nameOverride = null)
        {
            QualifiedName udtName = nameOverride ?? item.Name;
            string expandedName = Expanded(udtName);
            ColumnDataType dataType = item.ArrayElementDataType ?? new ColumnDataType(Engine.Type, item.SystemType)
            { Precision = item.Precision, Scale = item.Scale };
            string nullability = item.Nullable ? StringResolver.GetString(1332330961) : StringResolver.GetString(1332471639);
            return
                $"{StringResolver.GetString(1332398542)}{expandedName}{StringResolver.GetString(1332398553)}{expandedName}" +
                $"{StringResolver.GetString(1332330329)}{dataType}{StringResolver.GetString(1332331628)}{nullability}" +
                $"{StringResolver.GetString(1332330969)}{statementEnd}";
        }
        /// <summary>
        /// The drop is guarded by type_id, so running it when the type is absent does nothing.
        /// statementEnd comes on its own line after the drop.
        /// </summary>
        public override string UserDataTypeDdlDrop(Model.UserDataType item, QualifiedName? nameOverride = null)
        {
            QualifiedName udtName = nameOverride ?? item.Name;
            string expandedName = Expanded(udtName);
            return
                $"""
                if type_id('{expandedName}') is not null
                    DROP TYPE {expandedName};
                {statementEnd}
                """;
        }

        /// <summary>
        /// Unlike UserDataTypeDdlDrop there is no existence guard, so running this against a type
        /// that does not exist raises a server error.
        /// </summary>
        public override string DropUDTDdl(QualifiedName udtName)
        {
            return "drop type " + Expanded(udtName) + ";";
        }
        /// <summary>
        /// Sequences exist only from major version 11; both the fetch and the DDL generation check
        /// this.
        /// </summary>
        private bool SupportsSequences => ParentServer.MajorVersion >= 11;

        /// <summary>
        /// The list is cleared first, so on older servers it ends up empty; otherwise each row is
        /// handed to ProcessSequence.
        /// </summary>
        public override Task FetchSequences()
        {
            SequencesClear();

            if (!SupportsSequences)
                return Task.CompletedTask;

            return ProcessRecordsSafeAsync(
                StringResolver.GetString(1332398495),
                ProcessSequence);
        }

        /// <summary>
        /// Returns null on servers without sequences. Otherwise it writes one clause per line, with
        /// an absent bound or cache written in its no form. For example start 1, increment 1, no
        /// min, max 100, no cycle and cache 50 give create sequence, the name, as the type, start
        /// with 1, increment by 1, no minvalue, maxvalue 100, no cycle, cache 50;.
        /// </summary>
        public override string SequenceDdlCreate(Model.Sequence item, QualifiedName? nameOverride = null)
        {
            if (!SupportsSequences)
                return null;

            var sb = new StringBuilder("create sequence ", 512);
            var name = nameOverride ?? item.Name;
            sb.AppendLine(Expanded(name));
            sb.Append('\t').AppendLine($"as {item.DataType}");
            sb.Append('\t').AppendLine($"start with {item.Start}");
            sb.Append('\t').AppendLine($"increment by {item.Increment}");
            sb.Append('\t').AppendLine(item.Min.HasValue ? $"minvalue {item.Min}" : "no minvalue");
            sb.Append('\t').AppendLine(item.Max.HasValue ? $"maxvalue {item.Max}" : "no maxvalue");
            sb.Append('\t').AppendLine(item.IsCycling ? "cycle" : "no cycle");
            sb.Append('\t').Append(item.IsCached ? $"cache {item.CacheSize}" : "no cache");
            sb.AppendLine(";");
            return sb.ToString();
        }

        /// <summary>
        /// Table types keyed by schema-qualified name, each holding its columns;
        /// FetchTableDataTypes fills it.
        /// </summary>
        Dictionary<QualifiedName, TableDataType> userTableDataTypes = new();

        /// <summary>
        /// Names only, filled by FetchUserTableTypes and exposed read-only through UserTableTypes.
        /// </summary>
        readonly System.Collections.Generic.List<QualifiedName> userTableTypes = new();

        /// <summary>
        /// Builds a new array copy on every access.
        /// </summary>
        public TableDataType[] TableDataTypes => userTableDataTypes.Values.ToArray();

        /// <summary>
        /// Populates <see cref="TableDataTypes"/>, the catalog of user-defined table types.
        /// </summary>
        protected void FetchTableDataTypes()
        {
            // Clearing comes first, so below major version 10 the catalog stays empty.
            userTableDataTypes.Clear();
            if (ParentServer.MajorVersion < 10)
                return;

            using IDataReader reader = GetReader(StringResolver.GetString(1332400043), 30);
            QualifiedName last = new();
            TableDataType? table = null;

            // Rows come one per column. A new TableDataType starts whenever the schema and table
            // name differ from the previous row, so the query must keep each type's columns
            // together. A name that appears again later would reach Dictionary.Add with a
            // duplicate key and throw.
            while (reader.Read())
            {
                var name = new QualifiedName(AsString(reader["SchemaName"]), AsString(reader["TableName"]));
                if (name != last)
                {
                    table = new(AsString(reader["SchemaName"]), AsString(reader["TableName"]), this);
                    userTableDataTypes.Add(name, table);
                    last = name;
                }
                var col = new SqlColumn(AsString(reader["ColumnName"]), Engine);
                var c = table!.AddColumn(col);
                // Column details are read by the same ReadColumnType as table columns, so the user
                // data types must already be fetched before this runs.
                ReadColumnType(reader, null, c);
            }
        }
        /// <summary>
        /// Drops a table type by its expanded name, with no existence guard.
        /// </summary>
        public string DropTableTypeDdl(QualifiedName uttName) =>
            "drop type " + Expanded(uttName) + ";";

        /// <summary>
        /// Drops only when object_id finds a user table (type U) under the name. The expanded name
        /// goes through a Replace before it is placed in the quoted literal.
        /// </summary>
        public override string TableDropDdl(QualifiedName tableName)
        {
            var tname = Expanded(tableName);
            return $"if object_id('{tname.Replace(StringResolver.GetString(1332342432), StringResolver.GetString(1332330924))}', N'U') is not null " +
                   $"drop table {tname}{StringResolver.GetString(1332330969)}{statementEnd}";
        }
        /// <summary>
        /// Clears the table list and adds one table per row. From major version 9 the query is
        /// chosen with or without views and DESCRIPTION is read into Comment; older servers get an
        /// empty comment. Timeout 0 lets the query run without limit.
        /// </summary>
        public override void FetchTables(bool includeViews)
        {
            ClearTables();
            string sql = ParentServer.MajorVersion >= 9 ?
                includeViews ? StringResolver.GetString(1332400181) : StringResolver.GetString(1332400969)
                : StringResolver.GetString(1332400681);
            using (IDataReader reader = GetReader(sql, 0))
            {
                QualifiedName name;
                while (reader.Read())
                {
                    name = new QualifiedName(AsString(reader["schemaName"]), (string)reader["tableName"]);
                    AddTable(name).Comment = ParentServer.MajorVersion >= 9 ? reader["DESCRIPTION"].ToString() : string.Empty;
                }
            }
        }

        /// <summary>
        /// The comment, schema and table name all pass through Escape; the extra fragment is
        /// inserted only from major version 9.
        /// </summary>
        public override string TableCommentSql(QualifiedName tableName, string comment)
        {
            string isSql = MajorVersion >= 9 ? StringResolver.GetString(1332400534) : string.Empty;
            return $"{StringResolver.GetString(1332400553)}{isSql}{StringResolver.GetString(1332400573)}{Escape(comment)}" +
                   $"{StringResolver.GetString(1332401768)}{Escape(tableName.Parent)}{StringResolver.GetString(1332401783)}" +
                   $"{Escape(tableName.Name)}{StringResolver.GetString(1332401693)}";
        }

        /// <summary>
        /// Returns a SqlTable, so the tables added for this database use the SQL Server table
        /// model.
        /// </summary>
        public override Model.Table NewTable(QualifiedName name)
        {
            return new SqlTable(name, this);
        }

        /// <summary>
        /// Returns (false, empty) below major version 9. Otherwise it returns one entry per table
        /// and partition, built from partition rows with index id 0 or 1, that is the heap or
        /// clustered index, so nonclustered index pages are not counted again.
        /// </summary>
        public override async Task<(bool Success, TableSizeInformation[] Sizes)> GetApproximateTableSizesAsync(QualifiedName[]? tableNames = null)
        {
            if (ParentServer.MajorVersion < 9)
                return (false, []);

            // bytes multiplies the reserved page count by 8 and then by 1024, since a page is 8
            // KB; 10 pages give 81920 bytes.
            string sql = $"""
                select
                sys_tables.schema_id,
                schema_name(sys_tables.schema_id) as schema_name,
                object_id(sys_tables.name) as object_id,
                sys_tables.name as table_name,
                (sum(sys_partitions.reserved_page_count) * 8.0) * 1024.0 as bytes,
                sum(sys_partitions.row_count) as record_count,
                sys_partitions.partition_number as partition_number
                from sys.tables
                left join sys.partitions
                    on sys_partitions.object_id = sys_tables.object_id
                where sys_partitions.index_id in (0,1)
                {GetTableFilterSql(tableNames, "t", "schs")}
                group by sys_tables.schema_id, sys_tables.name, sys_partitions.partition_number
                """;

            List<TableSizeInformation> toReturn = new();
            // A read error is kept until the reader is disposed and is then rethrown through
            // ExceptionDispatchInfo, which keeps the original stack trace.
            Exception? exception = null;
            await using (var reader = GetDbReader(sql, 0))
            {
                try
                {
                    while (await reader.ReadAsync())
                    {
                        // Names are built with the case rule from NameComparisonMode, so they
                        // compare the same way as the other names this adapter reads.
                        var name = QualifiedName.ParsedCaseSensitivity(
                            new QualifiedName(reader["schema_name"].ToString(), reader["table_name"].ToString()),
                            NameComparisonMode);
                        toReturn.Add(new TableSizeInformation()
                        {
                            Name = name,
                            Bytes = reader["bytes"].ToLong(),
                            RecordCount = reader["record_count"].ToLong(),
                            Partition = reader["partition_number"].ToInteger()
                        });
                    }
                }
                catch (Exception x)
                {
                    exception = x;
                }
            }
            if (exception != null)
                ExceptionDispatchInfo.Capture(exception).Throw();
            return (true, toReturn.ToArray());
        }

        /// <summary>
        /// An optional filter is added verbatim after where. A null scalar result gives a count of
        /// 0.
        /// </summary>
        public override async Task<long> GetTableRecordCountAsync(QualifiedName tableName, string? whereClause, int timeout = 30)
        {
            string? whereParam = whereClause.HasContent() ? " where " + whereClause : null;
            return (await ExecuteScalarAsync("select count(*) from " + Expanded(tableName) + whereParam, timeout)).ToNullableLong() ?? 0;
        }

        /// <summary>
        /// Builds a filter fragment from resolved pieces with the schema and table aliases
        /// inserted; FetchIndexes calls it with schs and t.
        /// </summary>
        private static string ObjectFilterSql(string schemaAlias, string tableAlias)
        {
            return $"{StringResolver.GetString(1332233519)}{schemaAlias}{StringResolver.GetString(1332329548)}{StringResolver.GetString(1332401705)}" +
                   $"{StringResolver.GetString(1332401725)}{tableAlias}{StringResolver.GetString(1332329548)}{StringResolver.GetString(1332401869)}" +
                   StringResolver.GetString(1332343647);
        }

        /// <summary>
        /// Reloads the columns of one table. Below major version 9 the query matches user tables
        /// only and orders by object id and column order. From 9 the object types include views
        /// when includeViews is set, and rows are ordered by object and column id. The reader is
        /// disposed in finally even if ReadColumnType throws.
        /// </summary>
        public override void FetchSingleTableColumns(Model.Table table, bool includeViews)
        {
            table.ClearColumns();
            IDataReader reader;
            string objectType = includeViews ? "'U', 'V'" : "'U'";
            string columnsSql = ParentServer.MajorVersion < 9 ? string.Concat(StringResolver.GetString(1332402002), table.Name.SqlCondition(Engine, "sysobjects.id", "sysobjects.name"), $"and sysobjects.type = 'U' order by sysobjects.id, syscolumns.colorder")
                : 
                $"""
                {StringResolver.GetString(1332401583)}{objectType})
                and {table.Name.SqlCondition(Engine, "objects.schema_id", "objects.name")}
                order by objects.object_Id, cols.column_Id
                """;
            reader = GetReader(columnsSql, 0);
            try
            {
                while (reader.Read())
                {
                    var column = table.AddColumn((string)reader["columnName"]);
                    ReadColumnType(reader, table.Name, column);
                }
            }
            finally
            {
                reader.Dispose();
            }
        }

        /// <summary>
        /// Clears the columns of every known table, then reads all columns in one query; rows whose
        /// table is not in Tables are skipped. Whether views are included follows
        /// Info.IncludeViews.
        /// </summary>
        public override void FetchAllTableColumnsAtOnce()
        {
            foreach (var table in Tables)
                table.ClearColumns();
            {
                Model.Table table;
                string objectType = Info.IncludeViews ? "'U', 'V'" : "'U'";
                string columnsSql = ParentServer.MajorVersion >= 9
                    ? $"{StringResolver.GetString(1332404207)}{objectType})"
                    : StringResolver.GetString(1332402515);

                {
                    // When the engine has no schemas, the schema part of the lookup name stays
                    // empty.
                    bool hasOwner = Engine.SupportsSchemas;
                    using IDataReader reader = GetReader(columnsSql, 0);
                    while (reader.Read())
                    {
                        string parent = hasOwner ? reader["SchemaName"].ToString() : string.Empty;
                        string owner = reader["OwnerName"].ToString();
                        var name = new QualifiedName(parent, owner);
                        table = FindTable(name);
                        if (table != null)
                        {
                            var column = table.AddColumn((string)reader["columnName"]);
                            ReadColumnType(reader, table.Name, column);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Fills one column from a catalog row. Table, view and table type queries all use this
        /// method, so those queries must return the same column names. User-defined types (major
        /// version 9 or later) take their type, precision and scale from the UserDataType already
        /// fetched and throw when it is missing. Other types are parsed from the type name and the
        /// size columns.
        /// </summary>
        private void ReadColumnType(IDataReader reader, QualifiedName? tableName, Model.TableColumn column)
        {
            column.ColumnId = reader[StringResolver.GetString(1332467618)].ToNullableInteger() ?? 0;
            column.NotNull = !Convert.ToBoolean(reader["allowsnull"]);
            column.Collation = reader["collation"].ToNullableString();
            column.IsComputed = Convert.ToBoolean(reader["IsComputed"]);
            column.ComputeExpression = AsString(reader["definitions"]);
            // is_persisted is read only from major version 9; the as bool? cast turns a null or
            // non-bool value into null, which Convert.ToBoolean reads as false.
            column.IsPersisted = (ParentServer.MajorVersion >= 9) &&
                                (Convert.ToBoolean(reader["is_persisted"] as bool?));
            column.Comment = ParentServer.MajorVersion >= 9 ? reader["ExtendedProperty"].ToNullableString() : null;
            string defaultValueString = AsString(reader["defaultValue"]);
            var target = column.DataType;
            string type = (string)reader["dataType"];

            {
                // The user type lookup combines ownerName with the type name, so it matches only
                // types registered under that same schema-qualified name.
                if (ParentServer.MajorVersion >= 9 && Convert.ToBoolean(reader["IsUserDefined"]))
                {
                    string ownerName = (string)reader["ownerName"];
                    var udt = UserDataTypeFind(new QualifiedName(ownerName, type));
                    if (udt == null)
                        throw new Exception(StringResolver.GetString(1332388722));
                    target.ColumnType = udt.SystemType;
                    target.Precision = udt.Precision;
                    target.Scale = udt.Scale;
                    target.UserTypeName = new QualifiedName(ownerName, type);
                    column.Default = Engine.ParseDefaultValue(defaultValueString, target.ColumnType);
                }
                else
                {
                    var dataType = column.SetDataType(type);
                    var short_size = reader["size_precision"].ToNullableInteger() ?? -1;
                    var real_size = reader["length"].ToNullableInteger() ?? -1;
                    int scale = reader["size_scale"].ToNullableInteger() ?? -1;
                    // Numeric types take precision from the length column and all others from
                    // size_precision; a null in either one reads as -1.
                    target.Precision = target.ColumnType.IsNumber() ? real_size : short_size;
                    // Multi-byte text reports bytes, so nvarchar(50) arrives as 100 and is halved
                    // to 50. The -1 that marks MAX is left alone.
                    if (target.Precision != -1 && target.ColumnType.IsTextMultiByte())
                        target.Precision /= 2;

                    target.Scale = scale;

                    if (target.ColumnType is ColumnType.TIME or ColumnType.DATETIME2_mssql or ColumnType.TIMESTAMP_WITH_TZ)
                    {
                        // Time-based types keep their fractional digits in scale, so datetime2(3)
                        // ends with Precision 3 and Scale -1.
                        target.Precision = target.Scale;
                        target.Scale = -1;
                    }
                    else if (dataType != null)
                    {
                        // A zero that the type's format does not use is turned into -1, which
                        // means not set.
                        if (target.Precision == 0 && !dataType.Format.HasPrecision())
                            target.Precision = -1;
                        if (target.Scale == 0 && !dataType.Format.HasScale())
                            target.Scale = -1;
                    }

                    // A -1 precision left on a variable-length type marks MAX, so varchar(max)
                    // becomes VARCHARMAX_mssql. This step must run after the halving and the zero
                    // rules above.
                    target.ColumnType = target.ColumnType switch
                    {
                        ColumnType.VARCHAR when target.Precision == -1 => ColumnType.VARCHARMAX_mssql,
                        ColumnType.NVARCHAR when target.Precision == -1 => ColumnType.NVARCHARMAX_mssql,
                        ColumnType.VARBINARY when target.Precision == -1 => ColumnType.VARBINARYMAX_mssql,
                        _ => target.ColumnType
                    };
                    // The default is parsed after the MAX switch so it sees the final column type.
                    column.Default = Engine.ParseDefaultValue(defaultValueString, target.ColumnType);
                    column.Incrementing = Convert.ToBoolean(reader["is_identity"]);
                    if (column.Incrementing)
                    {
                        // Identity columns read their seed and increment, and each one defaults to
                        // 1 when it is null.
                        object seed = reader["seed_value"], increment = reader["increment_value"];
                        column.IncrementingSeed = seed.IsDbNull() ? 1L : Convert.ToInt64(seed);
                        column.IncrementingIncrement = increment.IsDbNull() ? 1 : Convert.ToInt32(increment);

                    }
                    else
                    {
                        // A column that is not an identity column still counts as incrementing
                        // when its default text contains NEXT VALUE FOR, and it is then also
                        // marked as sequence-driven.
                        column.Incrementing = defaultValueString.Contains("NEXT VALUE FOR");
                        column.IncrementingSequence = column.Incrementing;
                    }
                }

                // For known non-text types, a default of (NULL) is cleared so it is not kept as a
                // literal default.
                if (!target.IsUnknown && !target.ColumnType.IsText())
                    if (column.Default.ToString() == "(NULL)")
                        column.Default.Clear();
            }
        }
        /// <summary>
        /// Same pattern as TableCommentSql with a third COLUMN level; the comment and all three
        /// names are escaped, and the extra fragment appears only from major version 9.
        /// </summary>
        public override string ColumnCommentSql(QualifiedName tableName, string columnName, string comment) =>
            $"""
            exec sp_addextendedproperty
            {(MajorVersion >= 9 ? "[is_Description], " : string.Empty)}@value=N'{Escape(comment)}', 
            @level0type=N'SCHEMA',	@level0name=N'{Escape(tableName.Parent)}', 
            @level1type=N'TABLE',	@level1name=N'{Escape(tableName.Name)}', 
            @level2type=N'COLUMN',	@level2name=N'{Escape(columnName)}';
            """;

        /// <summary>
        /// Works in two passes. The first pass reads boundary rows for each partition function. The
        /// row with boundary id 1 sets the type and creates the descriptor and its definition text;
        /// every row adds its value and a SQL literal. After that pass, the joined literals replace
        /// a token in each definition and the typed boundary arrays are set. The second query links
        /// tables to partition ids and fills in column names.
        /// </summary>
        public override async Task FetchPartitioning(QualifiedName tableNameFilter = null)
        {
            PartitioningClear(tableNameFilter);
            var partitions = new Dictionary<int, Meta.Partitioning.IPartitioningDescriptor>();
            var boundaryValues = new Dictionary<int, List<object>>();
            var boundaryLiterals = new Dictionary<int, List<string>>();
            string quote = StringResolver.GetString(1332342432);
            string boundariesSql = StringResolver.GetString(1332410298) + TableFilter(tableNameFilter, "schs", "t") + StringResolver.GetString(1332410893);
            // These locals carry state from a function's first boundary row to its later rows, so
            // the rows must come ordered by function and then by boundary id.
            ColumnType partitionType = ColumnType.Unknown;
            int dateTimePrecision = -1;
            Model.TableColumn partitionColumn = null;

            await ProcessRecordsSafeAsync(
                boundariesSql,
                (record) =>
                {
                    int partitionId = record[StringResolver.GetString(1332408880)].ToInteger();
                    string functionName = (string)record[StringResolver.GetString(1332409026)];
                    bool isRight = record[StringResolver.GetString(1332409070)].ToBoolean();
                    int boundaryId = record[StringResolver.GetString(1332409078)].ToInteger();
                    object boundaryValue = record[StringResolver.GetString(1332408989)];
                    string typeName = (string)record[StringResolver.GetString(1332409002)];
                    int maxLength = record[StringResolver.GetString(1332409015)].ToNullableInteger() ?? -1;
                    int precision = record[StringResolver.GetString(1332232574)].ToNullableInteger() ?? -1;
                    int scale = record[StringResolver.GetString(1332232459)].ToNullableInteger() ?? -1;

                    // The first boundary of a function decides its type, its descriptor kind and
                    // its definition; later rows reuse partitionType and partitionColumn from this
                    // row.
                    if (boundaryId == 1)
                    {
                        Meta.Partitioning.IPartitioningDescriptor workingDescriptor;
                        partitionColumn = new SqlColumn(StringResolver.GetString(1332443266), Engine);
                        partitionColumn.ParseTypeName(typeName);
                        partitionType = partitionColumn.DataType.ColumnType;
                        string? conditionDef = null;
                        switch (partitionType)
                        {
                            // conditionDef holds the type arguments. decimal(10,2) gives (10,2)
                            // and datetime2 gives its scale. Multi-byte text halves max_length, so
                            // 200 bytes give (100); single-byte text uses max_length as it is.
                            case ColumnType.DECIMAL:
                                conditionDef = $" ({precision},{scale})";
                                break;
                            case ColumnType.DATETIME2_mssql:
                                dateTimePrecision = scale;
                                conditionDef = $" ({scale})";
                                break;
                            default:
                                if (partitionType.IsTextMultiByte())
                                    conditionDef = $" ({maxLength / 2})";
                                else if (partitionType.IsText())
                                    conditionDef = $" ({maxLength})";
                                break;
                        }
                        // The descriptor kind follows the type family. Types outside these
                        // families get NoPartitioning, which still receives a definition.
                        if (partitionType.IsDateTime())
                        {
                            var sd = new SimpleDataType(new ColumnDataType(EngineType.Synapse, partitionType), ColumnType.Unknown);

                            workingDescriptor = new Meta.Partitioning.Descriptors.DatePartitioning
                            {
                                IsRight = isRight,
                                SimpleDataType = sd,
                            };
                        }
                        else if (partitionType.IsNumberIntegral())
                        {
                            workingDescriptor = new Meta.Partitioning.Descriptors.ExplicitIntegralPartitioning
                            {
                                IsRight = isRight,
                            };
                        }
                        else if (partitionType.IsNumberFractional())
                        {
                            var sd = new SimpleDataType(new ColumnDataType(Engine.Type, partitionType)
                            { Precision = precision, Scale = scale }, ColumnType.Unknown);

                            workingDescriptor = new Meta.Partitioning.Descriptors.ExplicitDecimalPartitioning
                            {
                                IsRight = isRight,
                                SimpleDataType = sd
                            };
                        }
                        else if (partitionType.IsText())
                        {
                            workingDescriptor = new Meta.Partitioning.Descriptors.ExplicitStringPartitioning
                            {
                                IsRight = isRight
                            };
                        }
                        else
                        {
                            workingDescriptor = new Meta.Partitioning.Descriptors.NoPartitioning();
                        }
                        // isRight chooses whether RIGHT or LEFT is written into the definition
                        // text.
                        string direction = isRight ? "RIGHT" : "LEFT";
                        workingDescriptor.Definition =
                            $"{StringResolver.GetString(1332409181)}{functionName}{StringResolver.GetString(1332332328)}{typeName}{conditionDef}" +
                            $"{StringResolver.GetString(1332409209)}{direction}{StringResolver.GetString(1332409092)}{functionName}{StringResolver.GetString(1332409142)}";
                        partitions[partitionId] = workingDescriptor;
                    }

                    string boundaryLiteral;
                    // Text boundaries are quoted as they are. DATE becomes a quoted date. Other
                    // date types become a quoted date-time with the datetime2 scale. All remaining
                    // types go through Engine.SqlValue with the partition column's type.
                    if (partitionType.IsText())
                    {
                        boundaryLiteral = $"{quote}{boundaryValue}{quote}";
                    }
                    else if (partitionType.IsDate())
                    {
                        // dateTimePrecision is still -1 unless a datetime2 function set it, so it
                        // is raised to at least 0 before formatting.
                        dateTimePrecision = dateTimePrecision.AtLeast(0);
                        boundaryLiteral = partitionType == ColumnType.DATE
                            ? quote + boundaryValue.ToDateTime().ToSqlDate() + quote
                            : quote + boundaryValue.ToDateTime().ToSqlDateTime(dateTimePrecision, 1, 9999) + quote;
                    }
                    else
                    {
                        var sd = new SimpleDataType(partitionColumn.DataType, ColumnType.Unknown);
                        boundaryLiteral = Engine.SqlValue(sd, true, boundaryValue);
                    }
                    // Values and literals are appended in row order under the same partition id,
                    // so the two lists stay aligned.
                    boundaryValues.Append(partitionId, boundaryValue);
                    boundaryLiterals.Append(partitionId, boundaryLiteral);
                });

            // Each definition gets its comma-joined literals in place of the token. The typed
            // descriptors also receive their converted values, for example Convert.ToInt64 for
            // integral functions and Convert.ToDateTime for dates.
            foreach (var (partitionId, boundariesList) in boundaryValues)
            {
                var workingDescriptor = partitions[partitionId];
                workingDescriptor.Definition = workingDescriptor.Definition.Replace(
                    StringResolver.GetString(1332410939),
                    boundaryLiterals[partitionId].Join(StringResolver.GetString(1332343630)));
                if (workingDescriptor is Meta.Partitioning.Descriptors.DatePartitioning datePartitioning)
                {
                    datePartitioning.Boundaries = boundariesList.Select(Convert.ToDateTime).ToArray();
                }
                else if (workingDescriptor is Meta.Partitioning.Descriptors.ExplicitIntegralPartitioning integralDescriptor)
                {
                    integralDescriptor.Boundaries = boundariesList.Select(Convert.ToInt64).ToArray();
                }
                else if (workingDescriptor is Meta.Partitioning.Descriptors.ExplicitDecimalPartitioning decimalDescriptor)
                {
                    decimalDescriptor.Boundaries = boundariesList.Select(Convert.ToDecimal).ToArray();
                }
                else if (workingDescriptor is Meta.Partitioning.Descriptors.ExplicitStringPartitioning stringDescriptor)
                {
                    stringDescriptor.Boundaries = boundariesList.Select(Convert.ToString).ToArray();
                }
            }

            // Second pass: one row per partitioned table, giving its schema, table, partitioning
            // column and partition id.
            string tablesSql = StringResolver.GetString(1332411075) + TableFilter(tableNameFilter, "schs", "t") + StringResolver.GetString(1332233283);
            await ProcessRecordsSafeAsync(
                tablesSql,
                (record) =>
                {
                    string schemaName = (string)record[StringResolver.GetString(1332328389)];
                    string tableName = (string)record[StringResolver.GetString(1332328400)];
                    string columnName = (string)record[StringResolver.GetString(1332327424)];
                    int partitionId = record[StringResolver.GetString(1332408880)].ToInteger();
                    // Rows for tables that are not loaded are skipped.
                    if (!TryGetTable(schemaName, tableName, out Model.Table table, StringResolver.GetString(1332233801)))
                        return;
                    // The column name replaces a token in the shared definition and the result
                    // goes to a clone. The shared descriptor therefore keeps its token for other
                    // tables that use the same function.
                    string definition = partitions[partitionId].Definition.Replace(StringResolver.GetString(1332409306), columnName);
                    table.Partitioning = new Model.Partitioning(partitions[partitionId]).Clone();
                    table.Partitioning.Descriptor.ColumnNames = new[] { columnName };
                    table.Partitioning.Descriptor.Definition = definition;
                });
        }

        /// <summary>
        /// Clears all indexes and reads them from the catalog that matches the server version.
        /// Indexes that end up with no columns are then removed.
        /// </summary>
        public override void FetchAllIndexesAtOnce()
        {
            Tables.ForEach(table => table.ClearIndexes());
            if (ParentServer.MajorVersion >= 9)
                FetchIndexes();
            else
                FetchIndexes2000();
            foreach (var table in Tables)
                foreach (var ix in table.Indexes.Where(index => index.ColumnCount == 0))
                    table.RemoveIndex(ix);
        }
        /// <summary>
        /// Older-server path. Rows come one per index column, grouped by table and then by index
        /// name. A new table clears that table's indexes and a new name adds an index, so the query
        /// must keep these groups together.
        /// </summary>
        void FetchIndexes2000()
        {
            using (IDataReader reader = GetReader(StringResolver.GetString(1332388820), 0))
            {
                var lastName = new QualifiedName();
                var lastIndexName = string.Empty;
                Model.Table table = null;
                Model.Index index = null;
                while (reader.Read())
                {
                    var name = new QualifiedName(AsString(reader["owner"]), (string)reader["tableName"]);
                    if (name != lastName)
                    {
                        table = FindTable(name);
                        lastName = name;
                        table.ClearIndexes();
                        lastIndexName = string.Empty;
                    }
                    var nameIndex = (string)reader["indexName"];
                    if (nameIndex != lastIndexName)
                    {
                        index = table.AddIndex(nameIndex);
                        lastIndexName = nameIndex;
                        // Primary key is checked after unique, so an index with both flags ends as
                        // Primary.
                        if (Convert.ToBoolean(reader["isUnique"]))
                            index.Type = Model.IndexType.Unique;
                        if (Convert.ToBoolean(reader["isPrimaryKey"]))
                            index.Type = Model.IndexType.Primary;
                        index.SubType = Convert.ToBoolean(reader["isClus"]) ? Model.IndexSubType.Clustered : Model.IndexSubType.NonClustered;
                    }
                    index.AddColumn((string)reader["columnName"], Convert.ToBoolean(reader["isDescending"]) ? Model.Index.IndexDirection.Descending : Model.Index.IndexDirection.Ascending);
                }
            }
        }
        /// <summary>
        /// Reads index columns for all tables, or for one table when tableNameIn is given. Each row
        /// adds one column to the index found or created by name, so the rows of one index need not
        /// be next to each other. Rows for tables that are not loaded are logged and skipped.
        /// </summary>
        protected virtual void FetchIndexes(QualifiedName tableNameIn = null)
        {
            IDataReader reader;
            Model.IndexSubType temp;
            Model.Index index;
            string nameSchema, nameTable, nameIndex;
            Model.Table table;
            bool isColumnStore, isOrdered;
            // Included-column data comes from the catalog only from major version 15; older
            // servers get a constant 0.
            string includeCondition = ParentServer.MajorVersion >= 15
                ? "is_included_column as is_included_column,"
                : "cast(0 as bit) as is_included_column,";
            string filterSeparator = StringResolver.GetString(1332245729);
            // The query is joined from resolved text, the version-specific join, the object and
            // schema filters and the optional table filter, with a resolved separator between the
            // parts.
            string sqlindex =
                $"{StringResolver.GetString(1332389422)}{includeCondition}{StringResolver.GetString(1332389662)}{VersionSpecificAnd()}" +
                $"{filterSeparator}{ObjectFilterSql("schs", "t")}" +
                $"{filterSeparator}{SchemaIncludeFilter("schs")}" +
                $"{filterSeparator}{TableFilter(tableNameIn, "schs", "t")}{StringResolver.GetString(1332389185)}";
            using (reader = GetReader(sqlindex, 0))
            {
                while (reader.Read())
                {
                    nameSchema = reader["schema_name"].ToString();
                    nameTable = reader["objectName"].ToString();
                    nameIndex = reader["indexName"].ToString();
                    var type = reader["type"].ToInteger();
                    var isUnique = reader["isUnique"].ToBoolean();
                    var isPrimaryKey = reader["isPrimaryKey"].ToBoolean();
                    var columnName = reader["columnName"].ToString();
                    var isColumnIncluded = reader["is_included_column"].ToBoolean();
                    var is_descending_key = reader["is_descending_key"].ToInteger();
                    table = FindTable(nameSchema, nameTable);
                    if (table == null)
                    {
                        DebugLog(nameof(FetchIndexes),
                            $"{StringResolver.GetString(1332390477)}{nameIndex}{StringResolver.GetString(1332314866)}{nameSchema}{StringResolver.GetString(1332342697)}{nameTable}{StringResolver.GetString(1332472874)}",
                            null);
                        continue;
                    }
                    index = table.GetOrAddIndex(nameIndex);
                    if (isUnique)
                        index.Type = Model.IndexType.Unique;
                    // Checked after unique, so Primary wins when both flags are set.
                    if (isPrimaryKey)
                        index.Type = Model.IndexType.Primary;
                    // sys.indexes type codes map to subtypes, from 1 clustered through 7
                    // nonclustered hash; any other code becomes Invalid.
                    temp = type switch
                    {
                        1 => Model.IndexSubType.Clustered,
                        2 => Model.IndexSubType.NonClustered,
                        3 => Model.IndexSubType.Xml,
                        4 => Model.IndexSubType.Spatial,
                        5 => Model.IndexSubType.ClusteredColumnStore,
                        6 => Model.IndexSubType.NonClusteredColumnStore,
                        7 => Model.IndexSubType.NonClusteredHash,
                        _ => Model.IndexSubType.Invalid,
                    };
                    index.SubType = temp;
                    isColumnStore = temp is Model.IndexSubType.NonClusteredColumnStore or Model.IndexSubType.ClusteredColumnStore ? true : false;
                    // Columnstore indexes whose row has a nonzero is_descending_key are marked
                    // Ordered.
                    isOrdered = isColumnStore && is_descending_key != 0;
                    if (isOrdered)
                        index.Ordered = true;
                    var sortDirection = isColumnIncluded ? Model.Index.IndexDirection.Descending : Model.Index.IndexDirection.Ascending;
                    index.AddColumn(columnName, sortDirection);
                }
            }
        }
        /// <summary>
        /// Below major version 12 the join targets the heap entry (index id 0) in sys.indexes;
        /// newer servers use resolved text.
        /// </summary>
        private string VersionSpecificAnd() { string output = MajorVersion < 12 ? "sys.indexes as si on si.object_id = t.object_id and si.index_id = 0" : StringResolver.GetString(1332390401); return output; }
        /// <summary>
        /// Disabling keeps the index definition, and EnableIndexAsync rebuilds the index to bring
        /// it back. Errors from either one come back as failure results instead of being thrown.
        /// </summary>
        public override async Task<ResultTuple> DisableIndexAsync(QualifiedName tableName, string ixName)
        {
            try
            {
                await ExecuteSqlAsync($"alter index {Expanded(ixName)} on {Expanded(tableName)} disable;", 30);
                return ResultTuple.Success;
            }
            catch (Exception x)
            {
                return ResultTuple.Failure(x.Message, "Index {ixName} could not be disabled.");
            }
        }
        public override async Task<ResultTuple> EnableIndexAsync(QualifiedName tableName, string ixName)
        {
            try
            {
                await ExecuteSqlAsync($"alter index {Expanded(ixName)} on {Expanded(tableName)} rebuild;", 30);
                return ResultTuple.Success;
            }
            catch (Exception x)
            {
                return ResultTuple.Failure(x.Message, "Index {ixName} could not be rebuilt.");
            }
        }
        /// <summary>
        /// Single-table variant with the filter applied in the query. Empty indexes are removed
        /// from a copied list so the removal does not disturb the enumeration.
        /// </summary>
        public override void FetchSingleTableIndexes(Model.Table table)
        {
            table.ClearIndexes();
            if (ParentServer.MajorVersion >= 9)
                FetchIndexes(table.Name);
            else
                FetchIndexes2000(table);
            foreach (var ix in table.Indexes.Where(index => index.ColumnCount == 0).ToList())
                table.RemoveIndex(ix);
        }
        /// <summary>
        /// Rows for the given table come grouped by index name; a change of name starts a new
        /// index.
        /// </summary>
        void FetchIndexes2000(Model.Table table)
        {
            string sql = StringResolver.GetString(1332390452)
                + table.Name.SqlCondition(Engine, "sysobjects.id", "sysobjects.name")
                + "and si.id = sysobjects.id";
            using (var reader = GetReader(sql, 0))
            {
                string lastName = string.Empty;
                Model.Index index = null;
                while (reader.Read())
                {
                    string name = (string)reader["indexName"];
                    if (name != lastName)
                    {
                        index = table.AddIndex(name);
                        lastName = name;
                        if (Convert.ToBoolean(reader["isUnique"]))
                            index.Type = Model.IndexType.Unique;
                        if (Convert.ToBoolean(reader["isPrimaryKey"]))
                            index.Type = Model.IndexType.Primary;
                        index.SubType = Convert.ToBoolean(reader["isClus"]) ? Model.IndexSubType.Clustered : Model.IndexSubType.NonClustered;
                    }
                    index.AddColumn((string)reader["columnName"], Convert.ToBoolean(reader["isDescending"]) ? Model.Index.IndexDirection.Descending : Model.Index.IndexDirection.Ascending);
                }
            }
        }
        /// <summary>
        /// Lists only index and table names. It replaces IndexInfos and returns an array copy of
        /// it.
        /// </summary>
        public override TableIndexInfo[] FetchAllIndexes()
        {
            string sqlindex = ParentServer.MajorVersion >= 9 ? StringResolver.GetString(1332390209) : StringResolver.GetString(1332391507);
            IndexInfos.Clear();
            using (var reader = GetReader(sqlindex, 0))
            {
                while (reader.Read())
                    IndexInfos.Add(new TableIndexInfo
                    {
                        IndexName = reader["indexName"].ToString(),
                        TableName = new QualifiedName(reader["schema_name"].ToString(), reader["objectName"].ToString())
                    });
            }
            return IndexInfos.ToArray();
        }

        /// <summary>
        /// Builds one statement. A clustered columnstore index needs major version 11. A primary
        /// index becomes an ALTER TABLE primary key, with nonclustered added only for that subtype.
        /// Anything else becomes CREATE INDEX with an optional unique and a subtype keyword.
        /// Columns are expanded, and descending ones get desc, as in a, b desc.
        /// </summary>
        public override string IndexSql(QualifiedName tableName, string indexName, Model.IndexColumn[] indexColumns, Model.IndexType type, Model.IndexSubType subType)
        {
            string subTypeKeyword;
            bool supportsDeeperHierarchy = ParentServer.MajorVersion >= 11;
            string indexExpanded = Expanded(indexName);
            string outputTableName = Expanded(tableName);
            string outputColumnStr = indexColumns.Select(column => Expanded(column.Name) + (column.SortDirection == Model.Index.IndexDirection.Descending ? " desc" : string.Empty)).Join(',');

            if (subType == Model.IndexSubType.ClusteredColumnStore && supportsDeeperHierarchy)
            {
                return $"create clustered columnstore index {indexExpanded} on {outputTableName};";
            }
            else if (type == Model.IndexType.Primary)
            {
                string compoundString = subType == Model.IndexSubType.NonClustered ? "nonclustered " : string.Empty;
                return $"alter table {outputTableName} add constraint {indexExpanded} primary key {compoundString}({outputColumnStr});";
            }
            else
            {
                string indexTypeStr = type == Model.IndexType.Unique ? "unique " : string.Empty;

                // Spatial needs major version 10 and nonclustered columnstore needs 11; when the
                // version is too low, or for unlisted subtypes, no keyword is written and a plain
                // index is created. A clustered columnstore on a server below 11 also ends up
                // here.
                subTypeKeyword = (subType, supportsDeeperHierarchy) switch
                {
                    (Model.IndexSubType.Spatial, _) when ParentServer.MajorVersion >= 10 => "spatial ",
                    (Model.IndexSubType.Xml, _) => "xml ",
                    (Model.IndexSubType.Clustered, _) => "clustered ",
                    (Model.IndexSubType.NonClusteredColumnStore, true) => "nonclustered columnstore ",
                    _ => string.Empty
                };
                return $"create {indexTypeStr}{subTypeKeyword}index {indexExpanded} on {outputTableName}({outputColumnStr});";
            }
        }
        /// <summary>
        /// Only unique indexes get the engine-specific form; every other type uses the base
        /// implementation.
        /// </summary>
        public override string AnsiCompatibleIndexSql(QualifiedName tableName, string indexName, Model.IndexColumn[] indexColumns, Model.IndexType type)
        {
            if (type != Model.IndexType.Unique)
                return base.AnsiCompatibleIndexSql(tableName, indexName, indexColumns, type);
            IEnumerable<string> names = indexColumns.Select(p => Expanded(p.Name) + StringResolver.GetString(1332383841));
            string cols = string.Join(", ", names);
            return $"{StringResolver.GetString(1332391878)}{Expanded(indexName)} on {Expanded(tableName)}({Expanded(indexColumns.Select(p => p.Name))}{StringResolver.GetString(1332391934)}{cols};";
        }
        /// <summary>
        /// Clears one table's constraints and reads them again with a table filter.
        /// </summary>
        public override void FetchSingleTableConstraints(Model.Table table)
        {
            table.ClearConstraints();
            FetchConstraints(table.Name);
        }
        public override void FetchAllConstraintsAtOnce()
        {
            Tables.ForEach(table => table.ClearConstraints());
            FetchConstraints();
        }

        /// <summary>
        /// Reads one row per constraint and attaches it to the table, or to the column for
        /// column-level constraints other than foreign keys. Primary and unique key columns are
        /// copied from the index of the same name, so indexes must be loaded first; without that
        /// index the constraint keeps no columns. An unknown constraint type throws
        /// SwitchExpressionException.
        /// </summary>
        public virtual void FetchConstraints(QualifiedName tableNameFilter = null)
        {
            string sqlConstraints = ConstraintsSql(tableNameFilter);
            Model.Table table = null;
            ProcessRecordsSafe(sqlConstraints, (record) =>
            {
                var schemaName = record[StringResolver.GetString(1332328389)].ToString();
                var tableName = record[StringResolver.GetString(1332328400)].ToString();
                string constraintName = record["constraintName"].ToString();
                var name = new QualifiedName(schemaName, tableName);
                // SetTableForFetch gets the table variable by ref, and that variable is shared
                // across the rows of this fetch; when it returns false the row is skipped.
                if (!SetTableForFetch(name, ref table, $"where c.name = N'{constraintName}'"))
                    return;
                string ctype = record["constraint_type"].ToString();
                string foreignKeyType = StringResolver.GetString(1332409257);
                Model.Constraint constraint;
                int isColumn = Util.Extensions.ObjectExtensions.ToInteger(record["is_column"]);
                int isDisabled = Util.Extensions.ObjectExtensions.ToInteger(record["is_disabled"]);
                int isNotTrusted = Util.Extensions.ObjectExtensions.ToInteger(record["is_not_trusted_flag"]);
                if (isColumn == 1 && ctype != foreignKeyType)
                {
                    var columnName = record["columnName"].ToString();
                    constraint = table.FindColumn(columnName).AddConstraint(constraintName);
                }
                else
                {
                    constraint = table.AddConstraint(constraintName);
                }
                constraint.Disabled = isDisabled == 1;
                // Trusted is the inverse of the not-trusted flag, and Disabled is true only when
                // the flag is exactly 1.
                constraint.Trusted = isNotTrusted == 0;
                if (ctype == StringResolver.GetString(1332409268))
                {
                    constraint.Type = Model.ConstraintType.PrimaryKey;
                    var primaryKeyIndex = table.FindIndex(constraint.Name.Name);
                    if (primaryKeyIndex == null)
                        return;
                    constraint.AddColumns(primaryKeyIndex.ColumnNames);
                }
                else if (ctype == StringResolver.GetString(1332408397))
                {
                    constraint.Type = Model.ConstraintType.UniqueKey;
                    var uniqueKeyIndex = table.FindIndex(constraint.Name.Name);
                    if (uniqueKeyIndex == null)
                        return;
                    constraint.AddColumns(uniqueKeyIndex.ColumnNames);
                }
                else if (ctype == foreignKeyType)
                {
                    string foreignSchemaName = record["foreignSchemaName"].ToString();
                    string foreignTableName = record["foreignTableName"].ToString();
                    int? deleteAction = record["DeleteAction"].ToNullableInteger();
                    int? updateAction = record["UpdateAction"].ToNullableInteger();
                    constraint.Type = Model.ConstraintType.ForeignKey;
                    constraint.ForeignTableName = new QualifiedName(foreignSchemaName, foreignTableName);
                    constraint.DeleteAction = ToForeignKeyAction(deleteAction);
                    constraint.UpdateAction = ToForeignKeyAction(updateAction);
                    var childCols = record["ChildColumns"].ToNullableString();
                    var parentCols = record["ParentColumns"].ToNullableString();
                    // Foreign key column lists arrive as bracketed names, and a null list counts
                    // as empty. The child and parent lists are paired by position, so lists of
                    // different length throw InvalidOperationException.
                    var childColumnNames = childCols is null ? Array.Empty<string>() : ParseBracketedNames(childCols);
                    var parentColumnNames = parentCols is null ? Array.Empty<string>() : ParseBracketedNames(parentCols);
                    if (childColumnNames.Length != parentColumnNames.Length)
                        throw new InvalidOperationException(
                            $"FK '{constraintName}' has {childColumnNames.Length} child column(s) but {parentColumnNames.Length} parent column(s).");
                    for (int i = 0; i < childColumnNames.Length; i++)
                        constraint.AddFkColumn(childColumnNames[i], parentColumnNames[i]);
                }
                else if (ctype == StringResolver.GetString(1332408390))
                {
                    string? checkTextAtRecord = record["strText"].ToNullableString();
                    constraint.Type = Model.ConstraintType.Check;
                    constraint.Definition = checkTextAtRecord;
                }
                else if (ctype == StringResolver.GetString(1332408408))
                {
                    string? defaultText = record["strText"].ToNullableString();
                    constraint.Type = Model.ConstraintType.Default;
                    constraint.Definition = defaultText;
                }
                else
                {
                    throw new System.Runtime.CompilerServices.SwitchExpressionException(ctype);
                }
            });
        }

        /// <summary>
        /// Builds the constraints enumeration query, filtering it to a single table when one is supplied.
        /// </summary>
        string ConstraintsSql(QualifiedName tableNameFilter)
        {
            // The schema alias depends on which catalog is queried. The table filter is added only
            // when a name is given; otherwise the null filterClause interpolates as nothing.
            string schemaAlias = ParentServer.MajorVersion >= 9 ? StringResolver.GetString(1332328251) : StringResolver.GetString(1332391821);
            string filterClause = tableNameFilter != null
                ? " and " + tableNameFilter.SqlCondition(Engine, schemaAlias + StringResolver.GetString(1332391837), StringResolver.GetString(1332401645))
                : null;
            if (ParentServer.MajorVersion < 9)
            {
                return $"{StringResolver.GetString(1332391852)}{schemaAlias}{StringResolver.GetString(1332391864)}{schemaAlias}" +
                       $"{StringResolver.GetString(1332392299)}{filterClause}{StringResolver.GetString(1332393842)}";
            }
            return $"{StringResolver.GetString(1332391852)}{schemaAlias}{StringResolver.GetString(1332393782)}{schemaAlias}" +
                   $"{StringResolver.GetString(1332394600)}{filterClause}{StringResolver.GetString(1332393842)}";
        }

        /// <summary>
        /// Lists foreign keys with their table and referenced table. It replaces FkInfos and
        /// returns an array copy; constraint names use the collation's case rule.
        /// </summary>
        public override TableFkInfo[] FetchAllForeignKeys()
        {
            string sql = ParentServer.MajorVersion >= 9 ? StringResolver.GetString(1332394315) : StringResolver.GetString(1332395551);
            FkInfos.Clear();
            using (var reader = GetReader(sql, 0))
            {
                while (reader.Read())
                {
                    var tableName = new QualifiedName(reader[StringResolver.GetString(1332328389)].ToString(), reader[StringResolver.GetString(1332328400)].ToString());
                    var foreignTableName = new QualifiedName(reader[StringResolver.GetString(1332216736)].ToString(), reader[StringResolver.GetString(1332216753)].ToString());
                    var constraintName = new QualifiedName(reader[StringResolver.GetString(1332314609)].ToString(), NameComparisonMode);
                    FkInfos.Add(new TableFkInfo
                    {
                        ConstraintName = constraintName,
                        TableName = tableName,
                        ForeignTableName = foreignTableName
                    });
                }
            }
            return FkInfos.ToArray();
        }

        /// <summary>
        /// Maps <c>sys.foreign_keys.delete_referential_action</c> / <c>update_referential_action</c> to the
        /// <see cref="ForeignKeyAction"/> enum: 0=NO ACTION, 1=CASCADE, 2=SET NULL, 3=SET DEFAULT.
        /// </summary>
        internal static ForeignKeyAction ToForeignKeyAction(int? sqlAction) => sqlAction switch
        {
            0 => ForeignKeyAction.NoAction,
            1 => ForeignKeyAction.Cascade,
            2 => ForeignKeyAction.SetNull,
            3 => ForeignKeyAction.SetDefault,
            _ => ForeignKeyAction.NoAction
        };

        /// <summary>
        /// Parses a list of <c>[ident]</c> tokens joined by <c>,</c> into raw identifier names. Doubled <c>]]</c>
        /// inside a token is unescaped to a literal <c>]</c>. Throws <see cref="FormatException"/> on malformed input.
        /// </summary>
        internal static string[] ParseBracketedNames(string value)
        {
            // Walks the string once. Each token must start with '[', a doubled ]] inside it
            // becomes one ']', and a single ']' closes it; a ',' must follow unless the end is
            // reached. For example [a],[b]]c] gives a and b]c. An empty input gives an empty
            // array.
            var cols = new System.Collections.Generic.List<string>();
            var sb = new System.Text.StringBuilder();
            int i = 0;
            while (i < value.Length)
            {
                if (value[i] != '[')
                    throw new FormatException($"Expected '[' at offset {i} in column list '{value}");
                i++;
                sb.Clear();
                bool closed = false;
                while (i < value.Length)
                {
                    char c = value[i];
                    if (c == ']')
                    {
                        // A doubled bracket is an escaped ']' that belongs to the name, so both
                        // characters are consumed.
                        if (i + 1 < value.Length && value[i + 1] == ']')
                        {
                            sb.Append(']');
                            i += 2;
                            continue;
                        }
                        i++; // skip closing bracket
                        closed = true;
                        break;
                    }
                    sb.Append(c);
                    i++;
                }
                if (!closed)
                    throw new FormatException("Unterminated bracketed identifier in '" + value);
                cols.Add(sb.ToString());
                if (i < value.Length)
                {
                    if (value[i] != ',')
                        throw new FormatException($"Expected ',' or end at offset {i} in column list '{value}");
                    i++;
                    // A comma at the very end means an identifier is missing after it.
                    if (i == value.Length)
                        throw new FormatException("Trailing ',' in column list '" + value);
                }
            }
            return cols.ToArray();
        }
        /// <summary>Parses a function type description into the corresponding <see cref="FunctionType"/>.
        /// Unknown values throw.</summary>
        internal static FunctionType ParseFunctionType(string typeDesc) => typeDesc switch
        {
            "SQL_SCALAR_FUNCTION" => FunctionType.Scalar,
            "CLR_SCALAR_FUNCTION" => FunctionType.AssemblyScalar,
            "CLR_TABLE_VALUED_FUNCTION" => FunctionType.AssemblyTableValued,
            "SQL_INLINE_TABLE_VALUED_FUNCTION" => FunctionType.InlineTable,
            "SQL_TABLE_VALUED_FUNCTION" => FunctionType.TableValued,
            _ => throw new System.Runtime.CompilerServices.SwitchExpressionException(typeDesc),
        };

        /// <summary>
        /// Looks up the default constraint of one column by joining default constraints to columns.
        /// Returns the last name read, or an empty string when there is none. It connects if
        /// needed, and the finally block disconnects whenever the connection is open, so the
        /// connection is closed after the call.
        /// </summary>
        public override string GetDefaultConstraintName(Meta.QualifiedName tblName, Meta.Model.TableColumn column)
        {
            string sqlConstraint = $"select c.name from sys.default_constraints c join sys.columns cols on cols.object_id = c.parent_object_id and cols.column_id = c.parent_column_id where c.parent_object_id = OBJECT_ID(N'{Expanded(tblName)}') and cols.name = N'{Expanded(column.Name)}';";
            string columnName = string.Empty;
            try
            {
                if (!Connected)
                    Connect();
                IDataReader reader = GetReader(sqlConstraint, 30);
                while (reader.Read())
                    columnName = reader[0].ToString();
            }
            finally
            {
                if (Connected)
                    Disconnect();
            }
            return columnName;
        }

        /// <summary>
        /// A view may span several rows. GetOrAddView returns the same view for a repeated name,
        /// each row appends its text to Definition, and the dates come from the last row.
        /// </summary>
        public override async Task FetchViewsDdl()
        {
            ClearViews();
            string viewSql = ParentServer.MajorVersion >= 9 ? StringResolver.GetString(1332411625) : StringResolver.GetString(1332412269);
            using var reader = await GetReaderAsync(viewSql, 0);

            while (reader.Read())
            {
                var name = new QualifiedName(
                    reader[StringResolver.GetString(1332446682)].ToString(),
                    reader[StringResolver.GetString(1332467258)].ToString()
                );
                var t = GetOrAddView(name);
                t.CreateDate = reader[StringResolver.GetString(1332410253)].ToDateTime();
                t.ModifyDate = reader[StringResolver.GetString(1332410271)].ToDateTime();
                t.Definition = t.Definition + reader[StringResolver.GetString(1332410281)].ToNullableString();
            }
        }

        /// <summary>
        /// Reads the columns of a single view.
        /// </summary>
        public Meta.Model.TableColumn[] FetchSingleViewColumns(Meta.QualifiedName tableName)
        {
            // The version's query is a format string, with {0} for the schema and {1} for the view
            // name.
            string colQuery = string.Format(ParentServer.MajorVersion >= 9 ? StringResolver.GetString(1332380312) : StringResolver.GetString(1332395127), tableName.Parent, tableName.Name);
            var collection = new List<Meta.Model.TableColumn>();
            using (var reader = GetReader(colQuery, 0))
            {
                while (reader.Read())
                {
                    Model.TableColumn column = new SqlColumn((string)reader["columnName"], Engine);
                    ReadColumnType(reader, tableName, column);
                    collection.Add(column);
                }
            }
            return collection.ToArray();
        }
        /// <summary>
        /// Procedures follow the same pattern as views: rows with the same name append text chunks
        /// to one definition.
        /// </summary>
        public override async Task FetchProceduresDdl()
        {
            ClearProcedures();
            string procSql = ParentServer.MajorVersion >= 9 ? StringResolver.GetString(1332410864) : StringResolver.GetString(1332410480);
            using (var reader = await GetReaderAsync(procSql, 0))
            {
                while (reader.Read())
                {
                    var n = new QualifiedName(
                        reader["SchemaName"].ToString(),
                        reader["ObjectName"].ToString()
                    );
                    var t = GetOrAddProcedure(n);
                    t.CreateDate = reader["created"].ToDateTime();
                    t.ModifyDate = reader["modified"].ToDateTime();
                    t.Definition = t.Definition + reader["definition"].ToNullableString();
                }
            }
        }

        /// <summary>
        /// Populates parameter metadata for stored procedures and functions. Distinguishes return parameters by
        /// ordinal position.
        /// </summary>
        protected void FetchProcFuncParameters()
        {
            // Each row is a parameter of a procedure or function that must already be loaded; the
            // objectType column tells which one. Only for functions does ordinal 0 mark the return
            // value.
            string sql = ParentServer.MajorVersion >= 9 ? StringResolver.GetString(1332380024) : StringResolver.GetString(1332381438);
            using IDataReader reader = GetReader(sql, 30);
            while (reader.Read())
            {
                var procName = new QualifiedName((string)reader["N1"], (string)reader["N2"]);
                Model.ProcedureParameter param;
                if (((string)reader["objectType"]).Trim() == "P ")
                {
                    var proc = FindProcedure(procName);
                    param = proc.AddParameter((string)reader["name"]);
                }
                else
                {
                    var func = FindFunction(procName);
                    param = func.AddParameter((string)reader["name"]);
                    param.ReturnParameter = Convert.ToInt32(reader["ORDINAL_POSITION"]) == 0;
                }

                // Type is set only when the type name matches a known SQL Server definition;
                // otherwise the parameter keeps its default type.
                var df = ColumnDataTypeDef.FindDefinition(AsString(reader["DataType"]), DatabaseTypes.SqlServer);
                if (df is not null)
                    param.Type = df.ColumnType;
                // A prec of 0 falls back to size_precision. A precision of -1 on a variable-length
                // type marks MAX and switches the parameter to the MAX variant below.
                param.Precision = Convert.ToInt32(reader["prec"]) == 0 ? Convert.ToInt32(reader["size_precision"]) : Convert.ToInt32(reader["prec"]);
                param.Scale = Convert.ToInt32(reader["size_scale"]);
                // A parameter_mode of 1 marks an output parameter.
                param.Output = Convert.ToInt32(reader["parameter_mode"]) == 1;
                if (param.Type == ColumnType.VARCHAR && param.Precision == -1)
                    param.Type = ColumnType.VARCHARMAX_mssql;
                else if (param.Type == ColumnType.NVARCHAR && param.Precision == -1)
                    param.Type = ColumnType.NVARCHARMAX_mssql;
                else if (param.Type == ColumnType.VARBINARY && param.Precision == -1)
                    param.Type = ColumnType.VARBINARYMAX_mssql;

            }
        }

        /// <summary>
        /// Runs the synchronous FetchTriggers on the thread pool.
        /// </summary>
        public override async Task FetchTriggersDdl()
        {
            await Task.Run(FetchTriggers);
        }

        /// <summary>
        /// From major version 9 each row is one trigger action: the first row for a name creates
        /// the trigger and later rows only enable another action. Older servers return the
        /// definition text in chunks ordered by colid, and colid 1 starts a new trigger after the
        /// previous trigger's text is saved.
        /// </summary>
        protected void FetchTriggers()
        {
            ClearTriggers();
            Model.Trigger trigger;
            if (ParentServer.MajorVersion >= 9)
            {
                using IDataReader reader = GetReader(StringResolver.GetString(1332380888), 0);
                while (reader.Read())
                {
                    var name = new QualifiedName(AsString(reader["N1"]), (string)reader["N2"]);
                    trigger = FindTrigger(name);
                    if (trigger != null)
                    {
                        trigger.EnableAction((string)reader["action2"]);
                        continue;
                    }
                    name = new QualifiedName(
                        AsString(reader["N1"]),
                        (string)reader["N2"]
                    );
                    trigger = AddTrigger(name, (DateTime)reader["modify_date"], (DateTime)reader["create_date"]);
                    trigger.TableName = new QualifiedName((string)reader["N1"], (string)reader["N3"]);
                    trigger.Definition = AsString(reader["definition"]);
                    trigger.IsDisabled = Convert.ToInt32(reader["is_disabled"]) == 1;
                    trigger.IsForReplication = Convert.ToInt32(reader["is_not_for_replication"]) == 0;
                    trigger.TriggerTime = Convert.ToInt32(reader["is_instead_of_trigger"]) == 1 ? Model.TriggerTime.InsteadOf : Model.TriggerTime.AfterStatement;
                    trigger.EnableAction((string)reader["action2"]);
                }
            }
            else
            {
                using (IDataReader reader = GetReader(StringResolver.GetString(1332382563), 30))
                {
                    trigger = null;
                    StringBuilder sb = new();
                    while (reader.Read())
                    {
                        // A colid of 1 marks the first text chunk of a trigger; any other colid
                        // continues the current one.
                        if ((short)reader["colid"] == 1)
                        {
                            if (trigger != null)
                                trigger.Definition = sb.ToString();

                            var n = new QualifiedName(
                                AsString(reader["title2"]),
                                (string)reader["title1"]
                            );
                            trigger = AddTrigger(n, (DateTime)reader["created"], (DateTime)reader["created"]);
                            trigger.TableName = new QualifiedName((string)reader["N1"], (string)reader["N2"]);
                            if (Convert.ToInt32(reader["isInsert"]) == 1)
                                trigger.EnableAction(TriggerActivates.Insert);
                            if (Convert.ToInt32(reader["isUpdate"]) == 1)
                                trigger.EnableAction(TriggerActivates.Update);
                            if (Convert.ToInt32(reader["isDelete"]) == 1)
                                trigger.EnableAction(TriggerActivates.Delete);
                            sb.Length = 0;
                            sb.Append((string)reader["definition"]);
                        }
                        else
                        {
                            sb.Append((string)reader["definition"]);
                        }
                    }
                    // The last trigger's text is saved after the loop, because no later colid 1
                    // row saves it.
                    if (trigger != null)
                        trigger.Definition = sb.ToString();
                }
            }
        }

        /// <summary>
        /// Functions append text chunks the same way views do. ParseFunctionType throws for a type
        /// it does not know, which stops the fetch.
        /// </summary>
        public override async Task FetchFunctionsDdl()
        {
            ClearFunctions();
            string funcSql = ParentServer.MajorVersion >= 9 ? StringResolver.GetString(1332409910) : StringResolver.GetString(1332408647);
            using (IDataReader reader = await GetReaderAsync(funcSql, 0))
            {
                while (reader.Read())
                {
                    var n = new QualifiedName(
                        reader["N1"].ToString(),
                        reader["N2"].ToString()
                    );
                    var type = reader["Type"].ToString();
                    var cont = GetOrAddFunction(n);
                    cont.Type = ParseFunctionType(type);
                    cont.CreateDate = reader["create_date"].ToDateTime();
                    cont.ModifyDate = reader["modify_date"].ToDateTime();
                    cont.Definition = cont.Definition + reader["definition"].ToNullableString();
                }
            }
        }
        /// <summary>After successful <see cref="StartCollectingMessages"/>, contains all messages which were incurred.</summary>
        List<string> ReceivedMessages = new List<string>();
        /// <summary>Collection of database synonyms created.</summary>
        protected Dictionary<string, Meta.Model.Synonym> pSyn = new Dictionary<string, Meta.Model.Synonym>();
        /// <summary>Collection of database rules created.</summary>
        protected Dictionary<string, Meta.Rule> pRules = new Dictionary<string, Meta.Rule>();
        /// <summary>Collection of database assemblies created.</summary>
        protected Dictionary<string, Meta.DBAssembly> pAssemblies = new Dictionary<string, Meta.DBAssembly>();
        /// <summary>Collection of database files created.</summary>
        protected Dictionary<string, Meta.DbFile> filesList = new Dictionary<string, Meta.DbFile>();
        /// <summary>Collection of database roles created.</summary>
        protected Dictionary<string, Meta.DbRoles> iGrants = new Dictionary<string, Meta.DbRoles>();
        /// <summary>
        /// Each access builds a new array from its dictionary's values.
        /// </summary>
        public Meta.Model.Synonym[] Synonyms => pSyn.Values.ToArray();
        public Meta.Rule[] Rules => pRules.Values.ToArray();
        public Meta.DBAssembly[] Assemblies => pAssemblies.Values.ToArray();
        public Meta.DbFile[] DatabaseFiles => filesList.Values.ToArray();
        public Meta.DbRoles[] DatabaseRoles => iGrants.Values.ToArray();
        /// <summary>
        /// Keyed by the rule's Name. A duplicate key makes Dictionary.Add throw ArgumentException,
        /// which is why FetchRules clears the dictionary first.
        /// </summary>
        public Meta.Rule AddRule(string pName, string pSchema, DateTime pCreate, DateTime pModify)
        {
            Meta.Rule thisRule = new Meta.Rule(pName, pSchema, pCreate, pModify);
            pRules.Add(thisRule.Name.ToString(), thisRule);
            return thisRule;
        }

        /// <summary>
        /// Registers a database file descriptor for the current database.
        /// </summary>
        /// <param name="pName">The logical file name in the database.</param>
        /// <param name="pFile">The file path on disk.</param>
        /// <param name="pSize">The size of the file.</param>
        /// <param name="pMaxSize">The maximum size that the file can grow to.</param>
        /// <param name="pGrowth">The file growth setting.</param>
        /// <param name="pUsage">Indicates whether the file is used for data or log storage.</param>
        /// <returns>The newly created <see cref="Meta.DbFile"/> instance representing the registered file.</returns>
        public Meta.DbFile AddFile(string pName, string pFile, string pSize, string pMaxSize, string pGrowth, Meta.DbFileUsage pUsage)
        {
            Meta.DbFile dbFile = new Meta.DbFile(pName, pFile, pSize, pMaxSize, pGrowth, pUsage);
            // Keyed by the logical file name; a duplicate name throws ArgumentException.
            filesList.Add(dbFile.Name, dbFile);
            return dbFile;
        }

        public Meta.DbRoles AddRole(string pUserName, bool pOwner, bool pAccessAdmin, bool pSecurityAdmin, bool pDdlAdmin,
            bool pDataReader, bool pDataWriter, bool pDenyDataReader, bool pDenyDataWriter)
        {
            Meta.DbRoles thisGrant = new Meta.DbRoles(pUserName, pOwner, pAccessAdmin, pSecurityAdmin, pDdlAdmin, pDataReader, pDataWriter, pDenyDataReader, pDenyDataWriter);
            // Keyed by user name; a second row for the same user throws ArgumentException.
            iGrants.Add(thisGrant.UserName, thisGrant);
            return thisGrant;
        }
        public Meta.Model.Synonym AddSynonym(string pName, string pSchema, string pBaseName, DateTime pCreate, DateTime pModify, string ddl)
        {
            Meta.Model.Synonym thisSyn = new Meta.Model.Synonym(pName, pSchema, pBaseName, pCreate, pModify, ddl);
            pSyn.Add(thisSyn.Name.ToString(), thisSyn);
            return thisSyn;
        }
        public Meta.DBAssembly AddAssembly(string pName, string pFile, string pPermission, DateTime pCreate, DateTime pModify)
        {
            Meta.DBAssembly thisAss = new Meta.DBAssembly(pName, pFile, pPermission, pCreate, pModify);
            // Assemblies are keyed by name and file together, so the same name with different
            // files is allowed; name A with file 1 gives the key A Name\File 1.
            pAssemblies.Add(thisAss.Name + " Name\\File " + thisAss.File, thisAss);
            return thisAss;
        }
        /// <summary>
        /// Fetches database role metadata for the current database using the role query template.
        /// </summary>
        protected void FetchRoles()
        {
            // The query comes from DbRoles.QueryTemplate for this database. The flags arrive as
            // text, and only the exact string true counts as set.
            iGrants.Clear();
            using IDataReader reader = GetReader(Meta.DbRoles.QueryTemplate(Name.Name), 30);
            while (reader.Read())
            {
                var userName = (string)reader["UserName"];
                var bIsOwner = (string)reader["IsOwner"] == "true";
                var bIsDba = (string)reader["IsAccessAdmin"] == "true";
                var bIsPublic = (string)reader["IsSecurityAdmin"] == "true";
                var bIsDdl = (string)reader["IsDddlAdmin"] == "true";
                var bIsDataReader = (string)reader["IsDataReader"] == "true";
                var bIsDataWriter = (string)reader["IsDataWriter"] == "true";
                var bIsDenyDataReader = (string)reader["IsDenyDataReader"] == "true";
                var bIsDenyDataWriter = (string)reader["IsDenyDataWriter"] == "true";
                AddRole(userName, bIsOwner, bIsDba, bIsPublic, bIsDdl, bIsDataReader, bIsDataWriter, bIsDenyDataReader, bIsDenyDataWriter);
            }
        }
        /// <summary>
        /// Fetches synonyms defined in the current database.
        /// </summary>
        protected void FetchSynonyms()
        {
            // Older servers return at once here.
            if (ParentServer.MajorVersion < 9)
                return;
            using IDataReader reader = GetReader(StringResolver.GetString(1332382140), 30);
            pSyn.Clear();
            while (reader.Read())
            {
                var pName = (string)reader["SynonymName"];
                var pSchema = (string)reader["SchemaName"];
                var pBaseName = (string)reader["BaseName"];
                var pCreate = (DateTime)reader["create_date"];
                var pModify = (DateTime)reader["modify_date"];
                var ddl = (string)reader["definition"];
                AddSynonym(pName, pSchema, pBaseName, pCreate, pModify, ddl);
            }
        }
        /// <summary>
        /// Fetches assembly metadata for the current database.
        /// </summary>
        protected void FetchAssemblies()
        {
            // The assembly catalog is read only from major version 9.
            pAssemblies.Clear();
            if (ParentServer.MajorVersion < 9) return;
            using IDataReader reader = GetReader(StringResolver.GetString(1332383590), 30);
            pAssemblies.Clear();
            while (reader.Read())
            {
                var name = (string)reader["name"];
                var file = (string)reader["file_id"];
                var perm = (string)reader["permission_set_desc"];
                var created = (DateTime)reader["create_date"];
                var modified = (DateTime)reader["modify_date"];
                AddAssembly(name, file, perm, created, modified);
            }
        }
        /// <summary>
        /// Fetches rule objects defined in the current database.
        /// </summary>
        protected void FetchRules()
        {
            // The query is chosen by version, and each row adds one rule under its schema with its
            // dates.
            pRules.Clear();
            string sql2005 = ParentServer.MajorVersion >= 9 ? StringResolver.GetString(1332382858) : StringResolver.GetString(1332382837);
            using (IDataReader reader = GetReader(sql2005, 30))
            {
                while (reader.Read())
                {
                    var pSchema = (string)reader["N1"];
                    var pName = (string)reader["defaultName"];
                    var create = (DateTime)reader["create_date"];
                    var modified = (DateTime)reader["modify_date"];
                    AddRule(pName, pSchema, create, modified);
                }
            }
        }
        /// <summary>
        /// Subscribes to the connection's info messages and empties the buffer. Calling it twice
        /// without StopCollectingMessages subscribes twice, and each message is then recorded
        /// twice.
        /// </summary>
        public override void StartCollectingMessages()
        {
            NativeConnection.InfoMessage += NativeConnection_InfoMessage;
            ReceivedMessages.Clear();
        }
        public override void StopCollectingMessages()
        {
            NativeConnection.InfoMessage -= NativeConnection_InfoMessage;
        }
        /// <summary>
        /// Every SqlError in the event is stored, so one info message event can add several lines.
        /// </summary>
        private void NativeConnection_InfoMessage(object sender, Microsoft.Data.SqlClient.SqlInfoMessageEventArgs e)
        {
            foreach (Microsoft.Data.SqlClient.SqlError error in e.Errors)
                ReceivedMessages.Add(error.Message);
        }
        /// <summary>
        /// Returns a copy, so messages that arrive later do not change it.
        /// </summary>
        public override string[] CollectMessages()
        {
            return ReceivedMessages.ToArray();
        }
        /// <summary>
        /// The name is built from the project id, schema and table, so project 7 with dbo.Orders
        /// gives prj_7_dbo_Orders.
        /// </summary>
        public static string GetCaptureInstanceName(int projectUid, ObjectName tableName) => $"prj_{projectUid}_{tableName.Schema}_{tableName.Name}";
        /// <summary>
        /// Explicit values can be inserted into identity columns only while identity_insert is on,
        /// so a load is wrapped in these statements when any column is incrementing or
        /// sequence-driven. A null result means there is nothing to run.
        /// </summary>
        public override string SqlToRunBeforeLoad(QualifiedName tableName, IEnumerable<Model.TableColumn> columns)
        {
            if (!AnyIncrementingColumns(columns))
                return null;
            return $"set identity_insert {Expanded(tableName)} on;";
        }

        public override string SqlToRunAfterLoad(QualifiedName tableName, IEnumerable<Model.TableColumn> columns)
        {
            if (!AnyIncrementingColumns(columns))
                return null;
            return $"set identity_insert {Expanded(tableName)} off;";
        }
        protected static bool AnyIncrementingColumns(IEnumerable<Model.TableColumn> columns)
        {
            return columns.Any(column => column.Incrementing || column.IncrementingSequence);
        }
        /// <summary>
        /// Decimals with precision above 28 go straight to the SqlDecimal path, because the .NET
        /// decimal type cannot hold every such value. For other numeric columns the same path is
        /// the fallback when GetValue throws an overflow or range exception. Non-numeric errors,
        /// and readers that are not a SqlDataReader, are rethrown.
        /// </summary>
        public override object GetValueSource(IDataReader reader, int fieldIndex, ColumnType columnType, int? precision = null)
        {
            if (columnType == ColumnType.DECIMAL && precision is > 28 && reader is SqlDataReader sqlReader)
                return GetSqlDecimalSource(sqlReader, fieldIndex, columnType);
            try
            {
                return reader.GetValue(fieldIndex);
            }
            catch (Exception x) when (x is OverflowException or ArgumentOutOfRangeException or IndexOutOfRangeException
                && columnType.IsNumber())
            {
                if (reader is SqlDataReader dataReader)
                    return GetSqlDecimalSource(dataReader, fieldIndex, columnType);
                throw;
            }
        }

        /// <summary>
        /// Returns DBNull for null and the decimal when it fits. Otherwise it returns a truncated
        /// number from TryTruncateNumberString and raises a warning that names the type and column.
        /// If truncation fails, the overflow is rethrown.
        /// </summary>
        private object GetSqlDecimalSource(SqlDataReader reader, int fieldIndex, ColumnType columnType)
        {
            SqlDecimal sqlDecimal = reader.GetSqlDecimal(fieldIndex);
            if (sqlDecimal.IsNull)
                return DBNull.Value;
            try
            {
                return sqlDecimal.Value;
            }
            catch (OverflowException)
            {
                if (!Meta.Helper.TryTruncateNumberString(sqlDecimal.ToString(), sqlDecimal.IsPositive, out object output))
                    throw;
                GetValueReportWarning?.Invoke(
                    $"{StringResolver.GetString(1332342432)}{columnType}{StringResolver.GetString(1332383122)}{reader.GetName(fieldIndex)}{StringResolver.GetString(1332332836)}",
                    null);
                return output;
            }
        }

        /// <summary>
        /// Only XML strings are changed, through XmlWithoutDeclaredEncoding; every other value
        /// passes through unchanged.
        /// </summary>
        public override object GetValueTarget(object data, ColumnType columnType, bool notNull, int? precision = null)
        {
            if (columnType is not ColumnType.XML)
                return data;

            return data is not string xmlString ? data
                : Meta.Engines.SqlServerEngine.XmlWithoutDeclaredEncoding(xmlString);
        }

        /// <summary>
        /// Reads as server/database when a server is set, for example host/Sales, and as the
        /// database name alone otherwise.
        /// </summary>
        public override string BasicDescription
        {
            get
            {
                if (!string.IsNullOrWhiteSpace(Info.Server))
                    return Info.Server + '/' + Name.Name;
                else
                    return Name.Name;
            }
        }
        /// <summary>
        /// The third loader argument is always false here.
        /// </summary>
        public override Meta.Writer.IBulkLoader NewBulkLoader(Meta.Writer.BulkLoaderSettings settings)
        {
            return new SqlServerBulkLoader(this, settings, false);
        }
        /// <summary>
        /// Maps the system type ids of sequence data types. Id 240 is split by user type id into
        /// hierarchyid, geometry or geography, and any unlisted id throws
        /// SwitchExpressionException.
        /// </summary>
        private static ColumnType ParseSequenceType(int systemTypeId, int userTypeId) => systemTypeId switch
        {
            34 => ColumnType.IMAGE_mssql,
            35 => ColumnType.TEXT,
            36 => ColumnType.GUID,
            40 => ColumnType.DATE,
            41 => ColumnType.TIME,
            42 => ColumnType.DATETIME2_mssql,
            43 => ColumnType.TIMESTAMP_WITH_TZ,
            48 => ColumnType.UI1,
            52 => ColumnType.UI2,
            56 => ColumnType.I4,
            58 => ColumnType.SMALLDATETIME_mssql,
            59 => ColumnType.FLOAT,
            60 => ColumnType.MONEY_FRAC4,
            61 => ColumnType.DATETIME,
            62 => ColumnType.FLOAT,
            98 => ColumnType.SQLVARIANT,
            99 => ColumnType.NTEXT,
            104 => ColumnType.BINARY,
            106 => ColumnType.DECIMAL,
            108 => ColumnType.DECIMAL,
            122 => ColumnType.SMALLMONEY_mssql,
            127 => ColumnType.I8,
            240 => userTypeId switch
            {
                128 => ColumnType.HIERARCHYID,
                129 => ColumnType.GEOMETRY,
                130 => ColumnType.GEOGRAPHY,
                _ => throw new System.Runtime.CompilerServices.SwitchExpressionException(userTypeId)
            },
            165 => ColumnType.VARBINARY,
            167 => ColumnType.VARCHAR,
            173 => ColumnType.BINARY,
            175 => ColumnType.CHAR,
            189 => ColumnType.TIMESTAMP_BIN,
            231 => ColumnType.NVARCHAR,
            239 => ColumnType.NCHAR,
            241 => ColumnType.XML,
            _ => throw new System.Runtime.CompilerServices.SwitchExpressionException(systemTypeId),
        };

        /// <summary>
        /// Runs every fetch in a fixed order and reports each stage through callback before that
        /// stage starts. User types come before columns because ReadColumnType looks them up,
        /// indexes come before constraints because key columns come from indexes, and procedures
        /// and functions come before their parameters. MetadataFetched stays false if any step
        /// throws.
        /// </summary>
        public override async Task ReadMetadataAsync(Action<MetadataFetchStatus> callback, CancellationToken token)
        {
            MetadataFetched = false;
            callback?.Invoke(new MetadataFetchStatus(this, MetadataFetchStage.Table));
            FetchTables(includeViews: false);
            callback?.Invoke(new MetadataFetchStatus(this, MetadataFetchStage.Schema));
            FetchSchemas();
            callback?.Invoke(new MetadataFetchStatus(this, MetadataFetchStage.UserDataType));
            FetchUserDataTypes();
            FetchTableDataTypes();
            callback?.Invoke(new MetadataFetchStatus(this, MetadataFetchStage.Column));
            FetchAllTableColumnsAtOnce();
            callback?.Invoke(new MetadataFetchStatus(this, MetadataFetchStage.Index));
            FetchAllIndexesAtOnce();
            callback?.Invoke(new MetadataFetchStatus(this, MetadataFetchStage.Constraint));
            FetchAllConstraintsAtOnce();
            callback?.Invoke(new MetadataFetchStatus(this, MetadataFetchStage.View));
            await FetchViewsDdl();
            callback?.Invoke(new MetadataFetchStatus(this, MetadataFetchStage.Trigger));
            FetchTriggers();
            callback?.Invoke(new MetadataFetchStatus(this, MetadataFetchStage.Procedure));
            await FetchProceduresDdl();
            callback?.Invoke(new MetadataFetchStatus(this, MetadataFetchStage.Function));
            await FetchFunctionsDdl();
            callback?.Invoke(new MetadataFetchStatus(this, MetadataFetchStage.Parameter));
            FetchProcFuncParameters();
            callback?.Invoke(new MetadataFetchStatus(this, MetadataFetchStage.Synonym));
            FetchSynonyms();
            callback?.Invoke(new MetadataFetchStatus(this, MetadataFetchStage.DatabaseInfo));
            FetchDatabaseInfo();
            callback?.Invoke(new MetadataFetchStatus(this, MetadataFetchStage.Role));
            FetchRoles();
            callback?.Invoke(new MetadataFetchStatus(this, MetadataFetchStage.Assembly));
            FetchAssemblies();
            callback?.Invoke(new MetadataFetchStatus(this, MetadataFetchStage.Rule));
            FetchRules();
            callback?.Invoke(new MetadataFetchStatus(this, true));
            MetadataFetched = true;
        }
        /// <summary>
        /// Spatial columns get a resolved suffix on the base expression. Text columns get an
        /// explicit collation only when collate is set, and everything else is unchanged.
        /// </summary>
        public override string SqlExpressionColumnStringContent(string columnName, ColumnDataType columnDataType, bool targetNotNull = false, bool collate = false)
        {
            string content = base.SqlExpressionColumnStringContent(columnName, columnDataType, targetNotNull, collate);
            return columnDataType.ColumnType switch
            {
                ColumnType.GEOGRAPHY => content + StringResolver.GetString(1332384329),
                ColumnType.GEOMETRY => content + StringResolver.GetString(1332384329),
                _ => collate && columnDataType.ColumnType.IsText() ? $"{content} collate SQL_Latin1_General_CP1250_CI_AI" : content
            };
        }
        /// <summary>
        /// Maps sys.types system type ids to column types. Id 240 is split by user type id, 243 is
        /// a table type, and any unlisted id throws SwitchExpressionException, which stops the user
        /// type fetch.
        /// </summary>
        private static ColumnType ParseTypes(int systemTypeId, int userTypeId) => systemTypeId switch
        {
            34 => ColumnType.IMAGE_mssql,
            35 => ColumnType.TEXT,
            36 => ColumnType.GUID,
            40 => ColumnType.DATE,
            41 => ColumnType.TIME,
            42 => ColumnType.DATETIME2_mssql,
            43 => ColumnType.TIMESTAMP_WITH_TZ,
            48 => ColumnType.UI1,
            52 => ColumnType.I2,
            56 => ColumnType.I4,
            58 => ColumnType.SMALLDATETIME_mssql,
            59 => ColumnType.FLOAT,
            60 => ColumnType.MONEY_FRAC4,
            61 => ColumnType.DATETIME,
            62 => ColumnType.FLOAT,
            98 => ColumnType.SQLVARIANT,
            99 => ColumnType.NTEXT,
            104 => ColumnType.BIT,
            106 => ColumnType.DECIMAL,
            108 => ColumnType.DECIMAL,
            122 => ColumnType.SMALLMONEY_mssql,
            127 => ColumnType.I8,
            165 => ColumnType.VARBINARY,
            167 => ColumnType.VARCHAR,
            173 => ColumnType.BINARY,
            175 => ColumnType.CHAR,
            189 => ColumnType.TIMESTAMP_BIN,
            231 => ColumnType.NVARCHAR,
            239 => ColumnType.NCHAR,
            240 => userTypeId switch
            {
                128 => ColumnType.HIERARCHYID,
                129 => ColumnType.GEOMETRY,
                130 => ColumnType.GEOGRAPHY,
                _ => throw new System.Runtime.CompilerServices.SwitchExpressionException(systemTypeId)
            },
            241 => ColumnType.XML,
            243 => ColumnType.TABLE,
            _ => throw new System.Runtime.CompilerServices.SwitchExpressionException(systemTypeId),
        };

        /// <summary>
        /// From major version 9, text columns are reported as needing an explicit collation in
        /// ordering.
        /// </summary>
        public bool ForceCollationInOrder(ColumnType type)
        {
            return MajorVersion >= 9 && type.IsText();
        }

        /// <summary>
        /// Returns the first value the resolved query yields, or null when there are no rows.
        /// columnName is inserted as given, without Expanded.
        /// </summary>
        public object ReadRandomValueFromTableColumn(QualifiedName tableName, string columnName)
        {
            string sql = StringResolver.GetString(1332384543) + columnName + StringResolver.GetString(1332384555)
                + tableName.SqlServerExpanded() + StringResolver.GetString(1332384568);
            using IDataReader reader = GetReader(sql, 30);
            return reader.Read() ? reader[0] : null;
        }

        /// <summary>
        /// Any geometry or geography column switches loading from bulk to multi-row VALUES inserts;
        /// an empty type list gives Bulk.
        /// </summary>
        public override LoadMode OptimalLoadMode(IEnumerable<ColumnDataType> dataTypes)
        {
            if (!dataTypes.Select(dataType => dataType.ColumnType).Intersect(spatialTypes).Any())
                return LoadMode.Bulk;
            return LoadMode.MultiRowValues;
        }

        /// <summary>
        /// SQL Server cannot sort on text, ntext, image or xml values, so those types are reported
        /// as not sortable.
        /// </summary>
        public override bool IsColumnTypeSortable(ColumnType columnType)
        {
            return columnType is not (ColumnType.TEXT or ColumnType.NTEXT or ColumnType.IMAGE_mssql or ColumnType.XML);
        }

        /// <summary>
        /// Builds a sequence from one row, with the type from ParseSequenceType and the row's
        /// precision, and with a nullable min, max and cache size. Its DDL is then made by
        /// SequenceDdlCreate before it is registered.
        /// </summary>
        private void ProcessSequence(IDataRecord record)
        {
            string schemaName = record[StringResolver.GetString(1332384704)].ToString();
            string name = record[StringResolver.GetString(1332384720)].ToString();
            int systemTypeId = record[StringResolver.GetString(1332384742)].ToInteger();
            int userTypeId = record[StringResolver.GetString(1332384753)].ToInteger();
            int precision = record[StringResolver.GetString(1332232574)].ToInteger();
            long start = record[StringResolver.GetString(1332384665)].ToLong();
            long increment = record[StringResolver.GetString(1332384683)].ToLong();
            long? min = record[StringResolver.GetString(1332384689)].ToNullableLong();
            long? max = record[StringResolver.GetString(1332383809)].ToNullableLong();
            bool isCycling = record[StringResolver.GetString(1332439524)].ToBoolean();
            bool isCached = record[StringResolver.GetString(1332383825)].ToBoolean();
            int? cacheSize = record[StringResolver.GetString(1332439541)].ToNullableInteger();
            ColumnType columnType = ParseSequenceType(systemTypeId, userTypeId);
            var dataType = new ColumnDataType(EngineType.SQLServer, columnType) { Precision = precision };
            var sequence = new Model.Sequence(schemaName, name)
            {
                DataType = dataType,
                Start = start,
                Increment = increment,
                Min = min,
                Max = max,
                IsCycling = isCycling,
                IsCached = isCached,
                CacheSize = cacheSize
            };
            sequence.Definition = SequenceDdlCreate(sequence);
            SequenceAdd(sequence);
        }
    }
}
