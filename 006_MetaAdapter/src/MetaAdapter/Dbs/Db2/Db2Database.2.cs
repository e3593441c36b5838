/*
 * Connects to an IBM Db2 database and turns the tool's generic requests into Db2 provider objects.
 * The constructor sets the default schema from the login name. Connect opens any SSH tunnel and
 * then the connection, and GetCommand reopens the connection when needed. Every parameter gets its
 * type from ToDb2Type, and GetValueTarget reshapes each value before it is written. FetchIndexes
 * and FetchConstraints turn one catalog row per column into indexes and foreign keys, merging rows
 * that share a name on the current table.
 */
using Meta;
using Meta.Engines;
using Meta.Extensions;
using Meta.Model;
using System;
using System.Data;
using System.Data.Common;
using System.Linq;
using Util.Extensions;
using Index = Meta.Model.Index;

namespace MetaAdapter.Dbs.Db2
{
    public abstract class Db2Database : Database
    {
        /// <summary>
        /// DefaultSchema is set during construction, so it is ready before any query that depends
        /// on it runs.
        /// </summary>
        protected Db2Database(ConnInfo info, Server parentServer) : base(parentServer, info.Database)
        {
            Info = info;

            SetupDefaultSchema();
        }

        public override bool CanReadAllMetadataAtOnce => true;

        /// <summary>
        ///     Db2 folds unquoted identifiers to uppercase
        /// </summary>
        public override IdentifierComparisonMode NameComparisonMode => IdentifierComparisonMode.UppercasedInsensitive;

        public override ApproximateTableSizesMode ApproximateTableSizesCapability =>
            ApproximateTableSizesMode.AllTables;

        /// <summary>
        /// The cast throws InvalidCastException if the server's connection is not a DB2Connection,
        /// so every provider object below must share this one connection.
        /// </summary>
        public IBM.Data.Db2.DB2Connection NativeConnection => (IBM.Data.Db2.DB2Connection) ParentServer.Connection.DbConnection;

        public override void Connect()
        {
            // The tunnel is opened before the database is selected and opened, because the
            // connection may have to go through it.
            ReopenSshTunnel();
            try
            {
                ParentServer.Connection.UseDatabase(Name.Name);
                ParentServer.Connection.DbConnection.Open();
            }
            catch
            {
                // If selecting or opening the database fails, the tunnel is closed so none is left
                // open, and the original exception is rethrown unchanged.
                CloseSshTunnel();
                throw;
            }
        }

        private static IBM.Data.Db2.DB2Type ToDb2Type(ColumnType a)
        {
            // The switch has no discard arm, so a ColumnType not listed here throws
            // SwitchExpressionException. Unsigned integers widen to the next signed size: UI2 can
            // reach 65535, which exceeds SMALLINT's 32767, so it maps to INTEGER.
            return a switch
            {
                // Integers
                ColumnType.I1 => IBM.Data.Db2.DB2Type.Int8,
                ColumnType.UI1 => IBM.Data.Db2.DB2Type.SmallInt,
                ColumnType.I2 => IBM.Data.Db2.DB2Type.SmallInt,      // SMALLINT
                ColumnType.UI2 => IBM.Data.Db2.DB2Type.Integer,  // unsigned SMALLINT does not fit SMALLINT
                ColumnType.I3 => IBM.Data.Db2.DB2Type.Integer,
                ColumnType.UI3 => IBM.Data.Db2.DB2Type.Integer,  // unsigned medium integer => INT
                ColumnType.I4 => IBM.Data.Db2.DB2Type.Integer,
                ColumnType.UI4 => IBM.Data.Db2.DB2Type.BigInt,   // unsigned INT => BIGINT
                ColumnType.I8 => IBM.Data.Db2.DB2Type.BigInt,
                ColumnType.UI8 => IBM.Data.Db2.DB2Type.BigInt,   // unsigned BIGINT (use BIGINT)

                // Special numeric types
                ColumnType.YEAR => IBM.Data.Db2.DB2Type.Integer, // YEAR stored as INT

                // Floating point
                ColumnType.FLOAT => IBM.Data.Db2.DB2Type.Float,
                ColumnType.DOUBLE => IBM.Data.Db2.DB2Type.Double,

                // Fixed-point decimals
                ColumnType.DECIMAL => IBM.Data.Db2.DB2Type.Decimal,
                ColumnType.MONEY_FRAC2 => IBM.Data.Db2.DB2Type.Money,
                ColumnType.MONEY_FRAC4 => IBM.Data.Db2.DB2Type.Money,
                ColumnType.SMALLMONEY_mssql => IBM.Data.Db2.DB2Type.Money,

                // Date/Time
                ColumnType.TIME => IBM.Data.Db2.DB2Type.Time, // TIME
                ColumnType.DATE => IBM.Data.Db2.DB2Type.Date, // DATE
                ColumnType.SMALLDATETIME_mssql => IBM.Data.Db2.DB2Type.DateTime,
                ColumnType.DATETIME => IBM.Data.Db2.DB2Type.DateTime,
                ColumnType.DATETIME2_mssql => IBM.Data.Db2.DB2Type.DateTime,
                ColumnType.TIMESTAMP => IBM.Data.Db2.DB2Type.Timestamp, // TIMESTAMP
                ColumnType.TIMESTAMP_WITH_TZ => IBM.Data.Db2.DB2Type.TimeStampWithTimeZone,

                // Char/text
                ColumnType.CHAR => IBM.Data.Db2.DB2Type.Char, // CHAR
                ColumnType.VARCHAR => IBM.Data.Db2.DB2Type.VarChar, // VARCHAR
                ColumnType.VARCHARMAX_mssql => IBM.Data.Db2.DB2Type.Clob, // VARCHAR(MAX) => CLOB
                ColumnType.TEXT => IBM.Data.Db2.DB2Type.Clob, // TEXT stored as CLOB (Character Large Object)
                ColumnType.NCHAR => IBM.Data.Db2.DB2Type.Char, // NCHAR
                ColumnType.NVARCHAR => IBM.Data.Db2.DB2Type.VarChar, // NVARCHAR
                ColumnType.NVARCHARMAX_mssql => IBM.Data.Db2.DB2Type.Clob,
                ColumnType.NTEXT => IBM.Data.Db2.DB2Type.Clob,
                ColumnType.GUID => IBM.Data.Db2.DB2Type.VarChar, // UUID/Guid stored as text
                ColumnType.ROWID_ora => IBM.Data.Db2.DB2Type.VarChar,
                ColumnType.UROWID_ora => IBM.Data.Db2.DB2Type.VarChar,
                ColumnType.INTERVAL => IBM.Data.Db2.DB2Type.VarChar, // stored as string
                ColumnType.LONG_ora => IBM.Data.Db2.DB2Type.Clob, // Oracle LONG

                // Binary
                ColumnType.BIT => IBM.Data.Db2.DB2Type.Byte,
                ColumnType.BINARY => IBM.Data.Db2.DB2Type.Binary, // BINARY
                ColumnType.VARBINARY => IBM.Data.Db2.DB2Type.Binary,
                ColumnType.BLOB => IBM.Data.Db2.DB2Type.Binary,
                ColumnType.IMAGE_mssql => IBM.Data.Db2.DB2Type.Binary,
                ColumnType.RAW_ora => IBM.Data.Db2.DB2Type.Binary,
                ColumnType.LONG_RAW_ora => IBM.Data.Db2.DB2Type.Binary,
                ColumnType.TIMESTAMP_BIN => IBM.Data.Db2.DB2Type.Blob,

                // Boolean
                ColumnType.BOOLEAN => IBM.Data.Db2.DB2Type.VarChar,
                ColumnType.XML => IBM.Data.Db2.DB2Type.Xml  // XML
            };
        }

        protected override DbParameter GetParameter(string name, ParameterDirection direction, ColumnType dataType,
            int size)
        {
            // Size is passed to the provider as given, so callers choose the length for text and
            // binary types.
            return new IBM.Data.Db2.DB2Parameter(name, ToDb2Type(dataType), size) {Direction = direction};
        }

        public override DbDataAdapter GetAdapter(string sql)
        {
            return new IBM.Data.Db2.DB2DataAdapter(sql, NativeConnection);
        }

        public override DbCommandBuilder GetCommandBuilder(DbDataAdapter adapter)
        {
            // The adapter must be one made by GetAdapter, or the cast throws.
            return new IBM.Data.Db2.DB2CommandBuilder((IBM.Data.Db2.DB2DataAdapter) adapter);
        }

        public override DbCommand GetCommand(string sql, int timeout = 30)
        {
            // A closed connection is opened here, so commands work even when Connect was not
            // called again after the connection closed.
            if (NativeConnection.State != ConnectionState.Open) NativeConnection.Open();
            return new IBM.Data.Db2.DB2Command(sql, NativeConnection)
            {
                CommandTimeout = timeout
            };
        }

        public override DbParameter GetParameter(CommandParameter parameter)
        {
            // This overload sets no size and lets the provider work it out from the type and
            // value.
            return new IBM.Data.Db2.DB2Parameter(parameter.Name, ToDb2Type(parameter.Type))
                {Value = parameter.Value};
        }

        public override string ParameterPlaceholder(int index)
        {
            // Callers count from 1 and the names count from 0, so index 1 gives "@p0" and index 3
            // gives "@p2".
            return "@p" + (index - 1);
        }

        public override string BasicDescription
        {
            get
            {
                // With no server, only the database name is shown. Otherwise the result reads like
                // "host / DB".
                if (!Info.Server.HasContent()) return Name.Name;
                return Info.Server + @" / " + Name.Name;
            }
        }

        /// <inheritdoc />
        protected override string SchemasSystem => "SYSCAT";

        protected void SetupDefaultSchema()
        {
            // Each candidate is the username trimmed, with every "dbo." substring removed. The
            // lookup tries an exact match among SchemaNames, then a match with the name cased the
            // way this engine compares names, then an EqualsSimple match. If none is found, it
            // uses the cased name even though no such schema is listed.
            DefaultSchema = SchemaNames.FirstOrDefault(a => a.Equals(Info.Username.Trim().Replace("dbo.", string.Empty)))
                            ?? SchemaNames.FirstOrDefault(a =>
                                a.Equals(ApplyCasing(Info.Username.Trim().Replace("dbo.", string.Empty),
                                    false, CasingMode.Default, NameComparisonMode)))
                            ?? SchemaNames.FirstOrDefault(a => a.EqualsSimple(Info.Username.Trim().Replace("dbo.", string.Empty)))
                            ?? ApplyCasing(Info.Username.Trim().Replace("dbo.", string.Empty),
                                false, CasingMode.Default, NameComparisonMode);
        }

        public void FetchIndexes(string sql)
        {
            // The ordinals start at -1 and are filled in by the reader callback, and the record
            // callback reads columns through them. The table variable is passed by ref so
            // SetTableForFetch can keep or replace it from one row to the next.
            int sId = -1, sTable = -1, sName = -1, sColumn = -1, sType = -1, sDirection = -1;
            Table table = null;
            ProcessRecordsSafe(sql, (record) =>
            {
                // Schema, table and index names are trimmed, but column names are used as read.
                var schema = record[sId].ToString().Trim();
                var tName = record[sTable].ToString().Trim();
                var indexName = record[sName].ToString().Trim();
                var columnName = record[sColumn].ToString();
                var indexType = record[sType].ToString();
                var direction = record[sDirection].ToString();
                var tn = new QualifiedName(schema, tName);
                if (SetTableForFetch(tn, ref table, "index"))
                {
                    // Each row holds one column of an index, so GetOrAddIndex collects every row
                    // with the same index name into one Index.
                    var index = table.GetOrAddIndex(indexName);
                    // The type letter is upper-cased first: "U" and "P" give unique and primary,
                    // and any other letter gives a standard index.
                    index.Type = (indexType.ToUpperInvariant()) switch
                    {
                        "U" => IndexType.Unique,
                        "P" => IndexType.Primary,
                        _ => IndexType.Standard
                    };
                    // Only "A" counts as ascending. Any other value, including an empty one, gives
                    // descending.
                    var dir = direction.EqualsSimple("A") ? Index.IndexDirection.Ascending : Index.IndexDirection.Descending;
                    index.AddOrUpdateColumn(columnName, dir);
                }
            }, (reader) =>
            {
                sId = reader.GetOrdinal("TabSchema");
                sTable = reader.GetOrdinal("TabName");
                sName = reader.GetOrdinal("IndName");
                sColumn = reader.GetOrdinal("ColName");
                sType = reader.GetOrdinal("IndType");
                sDirection = reader.GetOrdinal("Direction");
            });
        }

        public override string DropIndexDdl(Index index)
        {
            // A primary key is dropped through its table's constraint rather than as a named
            // index. Every other index uses the base DDL.
            if (index.IsPrimary) 
                return "ALTER TABLE " + Expanded(index.TableName) + " DROP PRIMARY KEY";
            return base.DropIndexDdl(index);
        }

        public void FetchConstraints(string sql)
        {
            int sId = -1, sTable = -1, sSchemaRef = -1, sTableRef = -1, sFkeyName = -1, sColumns = -1, sColumnRef = -1, sUpdateRule = -1, sDeleteRule = -1;
            Table table = null;
            // There is one row per column pair of a foreign key. AddOrUpdateForeignKey merges rows
            // with the same constraint name, and each row sets the update and delete actions again
            // from its own values.
            ProcessRecordsSafe(sql, (record) =>
            {
                var schema = record[sId].ToString().Trim();
                var tName = record[sTable].ToString().Trim();
                var schemaRef = record[sSchemaRef].ToString().Trim();
                var tableRef = record[sTableRef].ToString().Trim();
                var constraintName = record[sFkeyName].ToString();
                var columnName = record[sColumns].ToString();
                var columnRef = record[sColumnRef].ToString();
                // The rule columns are read as nullable strings, so a missing rule reaches
                // ParseForeignKeyAction as null.
                var update = record[sUpdateRule].ToNullableString();
                var delete = record[sDeleteRule].ToNullableString();

                var tn = new QualifiedName(schema, tName);
                var foreign = new QualifiedName(schemaRef, tableRef);
                if (SetTableForFetch(tn, ref table, "FK"))
                {
                    var fk = table.AddOrUpdateForeignKey(constraintName, foreign);
                    fk.AddFkColumn(columnName, columnRef);
                    fk.UpdateAction = ParseForeignKeyAction(update);
                    fk.DeleteAction = ParseForeignKeyAction(delete);
                }
            }, (reader) =>
            {
                sId = reader.GetOrdinal("TabSchema");
                sTable = reader.GetOrdinal("TabName");
                sSchemaRef = reader.GetOrdinal("ReferencedTableSchema");
                sTableRef = reader.GetOrdinal("ReferencedTableName");
                sFkeyName = reader.GetOrdinal("ConstName");
                sColumns = reader.GetOrdinal(@"ColName");
                sColumnRef = reader.GetOrdinal("ReferencedColumnName");
                sUpdateRule = reader.GetOrdinal("UpdateRule");
                sDeleteRule = reader.GetOrdinal("DeleteRule");
            });
        }

        public override object GetValueTarget(object data, ColumnType columnType, bool notNull, int? precision = null)
        {
            switch (data)
            {
                // booleans are written as 1 or 0
                case bool b:
                    // A bool becomes the integer 1 or 0 rather than a provider boolean.
                    return b ? 1 : 0;
                case string s when precision != null && s.Length != precision && columnType.IsTextFixedWidth():
                    // Fixed-width text is fitted to the precision exactly. With precision 5, "ab"
                    // is padded to "ab   " and "abcdefg" is cut to "abcde". Strings that already
                    // fit, and all other values, are returned unchanged.
                    return s.Length < precision ? s.PadRight(precision.Value) : s[..precision.Value];
                default:
                    return data;
            }
        }

        internal static ForeignKeyAction ParseForeignKeyAction(string? a)
        {
            // The letter is upper-cased first, so "d" gives Cascade. A null input makes the whole
            // switch input null, which falls to the default arm and gives NoAction.
            return a?.ToUpperInvariant() switch
            {
                "A" => ForeignKeyAction.NoAction,
                "D" => ForeignKeyAction.Cascade,
                "N" => ForeignKeyAction.SetNull,
                "R" => ForeignKeyAction.Restrict,
                _ => ForeignKeyAction.NoAction  // fallback for unknown values
            };
        }
    }
}
