/*
 * Reads the database's system catalog tables into the shared schema model and runs SQL through the
 * server connection's native NuoDb client connection. Catalog reads are plain SQL, built by
 * appending the table name's SqlCondition filter and read row by row through GetReader. Each
 * table-level fetch clears what it fills (indexes, constraints, tables) before filling it again,
 * so a repeated call replaces rather than adds. Foreign key constraints are only kept when the
 * referenced table is already in the model, so FetchTables has to run before
 * FetchSingleTableConstraints. Creator must be called once so the shared factories can build this
 * database and its columns for EngineType.NuoDb.
 */
#nullable enable
using System;
using System.Linq;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using Meta;
using Meta.Interfaces;
using Meta.Model;

using NuoDb.Data.Client;

namespace MetaAdapter.Dbs.NuoDb {
    public class NuoDbDatabase : Database {
        #region Constructors
        public NuoDbDatabase(Server parentServer, string name) : base(parentServer, name) { }
        /// <summary>
        /// Builds its own NuoDbServer from the same connection info, names the database after
        /// info.Database, and keeps the info for later use.
        /// </summary>
        public NuoDbDatabase(ConnInfo info) : this(new NuoDbServer(info), info.Database) {
            Info = info;
        }
        public static void Creator() {
            // Both factories are keyed by EngineType.NuoDb, so shared code cannot create a NuoDb
            // database or column until this has run; calling it again overwrites the same entries.
            IDatabase.creators[EngineType.NuoDb] = info => new NuoDbDatabase(info);
            TableColumn.Creator[EngineType.NuoDb] = (engine, name) => new NuoDbColumn(name, engine);            
        }

        #endregion
        #region Generic (Shared) Database Methods
        /// <summary>
        /// Identifiers are uppercased and compared case-insensitively, so "Orders" and "ORDERS" are
        /// treated as the same name.
        /// </summary>
        public override Meta.IdentifierComparisonMode NameComparisonMode => IdentifierComparisonMode.UppercasedInsensitive;

        /// <summary>
        /// The database is selected on the shared server connection before that connection is
        /// opened.
        /// </summary>
        public override void Connect() {
            ParentServer.Connection.UseDatabase(Name.Name);
            ConnectNative(ParentServer.Connection.DbConnection);
        }

        private void ConnectNative(DbConnection dbConnection) {
            ParentServer.Connection.DbConnection.Open();
        }

        /// <summary>
        /// CommandTimeout is in seconds, and the result is the number of rows affected.
        /// </summary>
        public override int ExecuteSql(string sqlCommand, int timeout = 30) { // return number rows affected            	
            using var cmd = new NuoDbCommand(sqlCommand, NativeConnection);
            cmd.CommandTimeout = timeout;
            return cmd.ExecuteNonQuery();
        }

        #endregion

        /// <summary>
        /// The cast throws InvalidCastException if the server's connection is not a
        /// NuoDbConnection.
        /// </summary>
        public NuoDbConnection NativeConnection => (NuoDbConnection)ParentServer.Connection.DbConnection;


        public override TableIndexInfo[] FetchAllIndexes() { // for all tables
            string sql = @"Select OBJECTNAME	INDEXNAME, SCHEMA AS										
								             TABLESCHEMA,	TABLENAME,	COLUMNNAME										
                             From SYSTEM.INDEXES";

            // IndexInfos is cleared first, so the returned array holds only rows from this read.
            // The schema is trimmed at both ends and the table name only at its end.
            IndexInfos.Clear();
            using IDataReader reader = GetReader(sql, 0);
            while (reader.Read()) {
                IndexInfos.Add(new TableIndexInfo() {
                    IndexName = reader["INDEXNAME"].ToString(),
                    TableName = new QualifiedName(reader["TABLESCHEMA"].ToString().Trim(), reader["TABLENAME"].ToString().TrimEnd())
                });
            }
            return IndexInfos.ToArray();
        }

        [Flags]
        public enum NuoDbColumnFlags {
            NotNull = 0x0001,
            Searchable = 0x0002,
            CaseInsensitive = 0x0004,
            GeneratedIdentity = 0x0008
        }

        public override void FetchSingleTableColumns(Table table, bool includeViews) {
            const string COLUMN_NAME = "COLUMNNAME";
            const string FLAGS = "FLAGS";
            const string DATATYPE = "DATATYPE";
            const string PRECISION = "PRECISION";
            const string SCALE = "SCALE";
            const string DEFAULT = "DEFAULT";



            string sql = @"
                    select 
                    c.TABLENAME, c.TABLESCHEMA, COLUMNNAME, FLAGS, 
                    DATATYPE, displaywidth, PRECISION, SCALE, identitybase as IDENTITYSEED, identityincrement, DEFAULT
                    from system.tables t
                    join system.schemas ts on ts.schemaname = t.schemaname
                    join system.columns c on t.id = c.tableid
                    where " + table.Name.SqlCondition(Engine, "t.tablename", "t.schemaname") +
                           @"
                ";

            table.ClearColumns();
            using IDataReader reader = GetReader(sql); {
                while (reader.Read()) {
                    TableColumn column = table.AddColumn((string)reader[COLUMN_NAME]);

                    // FLAGS is a bit mask tested one bit at a time. For example, FLAGS = 5 (0x1 |
                    // 0x4) gives NotNull true, and the GeneratedIdentity test is false.
                    column.NotNull = (((int)reader[FLAGS] & (int)NuoDbColumnFlags.NotNull) == (int)NuoDbColumnFlags.NotNull);
                    var dt = column.DataType;
                    // ReSharper disable once PossibleNullReferenceException
                    var dtString = ((string)reader[DATATYPE]);
                    // The type is parsed from the catalog's type name; precision and scale are
                    // then taken from their own catalog columns.
                    column.ParseTypeName(dtString);

                    dt.Precision = (int)reader[PRECISION];
                    dt.Scale = (int)reader[SCALE];
                    // Seed and increment are always set to 1, whatever the catalog row holds.
                    column.IncrementingSeed = 1L;
                    column.IncrementingIncrement = 1L;
                    // A column counts as incrementing if the GeneratedIdentity bit (0x8) is set or
                    // the row has any non-null identity base.
                    column.Incrementing = (((int)reader[FLAGS] & (int)NuoDbColumnFlags.GeneratedIdentity) == (int)NuoDbColumnFlags.GeneratedIdentity) || !(reader["IDENTITYSEED"] is DBNull);
                    // The default text is handed to the engine's parser together with the column
                    // type, so the same text can parse differently for different types.
                    column.Default = Engine.ParseDefaultValue(reader[DEFAULT].AsString(), column.DataType.ColumnType);
                }
            }
        }

        /// <summary>
        /// For a given table, list all indexes. Computed onto the model table object.
        /// </summary>
        /// <param name="table">The table to be acted upon, inspected and described.</param>
        /// 
        public override void FetchSingleTableIndexes(Table table) {
            const string INDEXNAME = "INDEXNAME";
            const string NUMCOLS = "NUMCOLS";
            const string COLUMNNAME = "COLUMNNAME";

            // Existing indexes are dropped so the table ends up with only what this read returns.
            table.ClearIndexes();

            // locate the indexes. locate the columns names in each. 
            string sql = @"
                Select OBJECTNAME	INDEXNAME, SCHEMA AS										
								              TABLESCHEMA,	TABLENAME,	COLUMNNAME										
                From SYSTEM.INDEXES
                Where " + table.Name.SqlCondition(Engine, "TABLENAME", "TABLESCHEMA") +
                              @"
            ";
            using (IDataReader reader = GetReader(sql, 0)) {
                while (reader.Read()) {
                    if ((int)reader[NUMCOLS] == 0) { // we have an index
                        Meta.Model.Index index = table.AddIndex(reader[INDEXNAME].ToString());
                        switch ((int)reader["isprimary"]) {
                            case 0:
                                index.Type = IndexType.Primary;
                                break;
                            case 1:
                            case 4:
                                index.Type = IndexType.Unique;
                                break;
                            default:
                                index.Type = IndexType.Standard;
                                break;

                        }
                    }
                }
            }

            // get the column that is included in the index in case they declared more than one
            string sql2 = @"
                Select *
                From system.indexes
                Where " + table.Name.SqlCondition(Engine, "TABLENAME", "TABLESCHEMA") +
                         @"
            ";
            using (IDataReader reader = GetReader(sql2, 0)) {
                while (reader.Read()) {
                    // This second pass adds columns only to indexes created in the first pass; the
                    // ?. skips rows whose index was not added.
                    table.FindIndex(reader[INDEXNAME].ToString())?.AddColumn(reader[COLUMNNAME].ToString());
                }
            }
        }

        /// <summary>
        /// Fetches all the foreign keys in the current database. Note that this takes into account
        /// the NameComparisonMode so you may see multiple key pieces (columns -- allows composite keys) for
        /// a specific FK identified under a certain comparison mode.
        /// </summary>
        public override TableFkInfo[] FetchAllForeignKeys() {
            // The table that holds the key goes to TableName, and the referenced (primary) table
            // goes to ForeignTableName.
            string sql = @"
                Select keyname constraintName, foreignschema tableschema,
                       foreigntable tablename, primaryschema foreignTableschema, primarykey foreigntablename
                From system.checkconstraints            
                where constrainttype = 'KEY'          
            ";

            // Each row becomes its own entry, so a key with several columns can show up more than
            // once under the same constraint name.
            FkInfos.Clear();
            using IDataReader reader = GetReader(sql); {
                while (reader.Read()) {
                    var tableQualifiedName = new QualifiedName(reader["tableschema"].AsString(), reader["tablename"].ToString());
                    var foreignQualifiedName = new QualifiedName(reader["foreignTableschema"].AsString(), reader["foreigntablename"].ToString());

                    var constraintName = new QualifiedName(reader["constraintName"].ToString(), NameComparisonMode);
                    FkInfos.Add(new TableFkInfo() {
                        ConstraintName = constraintName,
                        TableName = tableQualifiedName,
                        ForeignTableName = foreignQualifiedName,
                    });
                }
                // The array is built inside the using block, so the reader is disposed only after
                // the result is ready.
                return FkInfos.ToArray();
            }
        }

        public override void FetchSingleTableConstraints(Table table) {
            string sql = @"
                select keyname constraintName, columnname, primaryschema foreignTableschema, 
                       primarykey foreigntablename, keyposition, foreignkeyupdaterule, foreignkeydeleterule
                from system.checkconstraints 
                where constrainttype = 'KEY' and " + table.Name.SqlCondition(Engine, "tablename", "tableschema") +
                         @"
            ";

            // Existing constraints are cleared so that only keys read here stay on the table.
            table.ClearConstraints();

            using IDataReader reader = GetReader(sql); {
                while (reader.Read()) {
                    int keyPosition = Convert.ToInt32(reader["keyposition"]); // 0 is first item

                    // Rows that reference a table not yet loaded into the model are skipped
                    // entirely, so FetchTables must have run first.
                    Table foreignTable = FindTable(new QualifiedName((string)reader["foreignTableschema"], (string)reader["foreigntablename"]));
                    if (foreignTable != null) {
                        var constraintName = reader["constraintName"].ToString();
                        // Only the row at key position 0 creates the constraint; later positions
                        // attach to the one already added. For example, a two-column key gives
                        // rows at positions 0 and 1: row 0 adds the constraint, and row 1 finds it
                        // and adds a second column pair.
                        Meta.Model.Constraint con = keyPosition == 0 ? table.AddConstraint(constraintName) : table.FindConstraint(constraintName);
                        con.Type = ConstraintType.ForeignKey;
                        con.ForeignTableName = foreignTable.Name;
                        // Delete rule codes 0 to 4 map to Cascade, Restrict, SetNull, NoAction and
                        // SetDefault in that order; any other code also maps to NoAction.
                        switch (Convert.ToInt32(reader["foreignkeydeleterule"])) {
                            case 0:
                                con.DeleteAction = ForeignKeyAction.Cascade;
                                break;
                            case 1:
                                con.DeleteAction = ForeignKeyAction.Restrict;
                                break;
                            case 2:
                                con.DeleteAction = ForeignKeyAction.SetNull;
                                break;
                            case 3:
                                con.DeleteAction = ForeignKeyAction.NoAction;
                                break;
                            case 4:
                                con.DeleteAction = ForeignKeyAction.SetDefault;
                                break;
                            default:
                                con.DeleteAction = ForeignKeyAction.NoAction;
                                break;
                        }
                        con.AddFkColumn(reader["columnname"].ToString(), reader["foreigntablename"].ToString());
                    }
                }
            }
        }

        /// <summary>
        /// Adapter-based loading is not available for this engine; commands come from GetCommand
        /// instead.
        /// </summary>
        public override DbDataAdapter GetAdapter(string sql) {
            throw new NotSupportedException();
        }

        public override DbCommandBuilder GetCommandBuilder(DbDataAdapter adapter) {
            throw new NotSupportedException();
        }

        public override DbCommand GetCommand(string sql, int timeout = 30) {
            // Every command uses the native connection with a timeout in seconds; the connection
            // must already be open.
            return new NuoDbCommand(sql, NativeConnection) { CommandTimeout = timeout };
        }

        public override DbParameter GetParameter(CommandParameter parameter) {
            // Only the name and value are copied, so the provider works out the parameter type
            // from the value.
            return new NuoDbParameter { ParameterName = parameter.Name, Value = parameter.Value };
        }

        protected override DbParameter GetParameter(string name, ParameterDirection parameterDirection, ColumnType dataType, int size) {
            throw new NotSupportedException();
        }

        /// <summary>
        /// MultiRowValues is returned whatever the column types are.
        /// </summary>
        public override LoadMode OptimalLoadMode(IEnumerable<ColumnDataType> dataTypes) {
            return LoadMode.MultiRowValues;
        }


        public override Table NewTable(QualifiedName name) {
            return new NuoDbTable(name, this);
        }

        public override void FetchTables(bool includeViews) {
            string sql =
                @"SELECT Tables.TABLENAME, Tables.SCHEMA AS TABLESCHEMA
		             FROM SYSTEM.TABLES Tables  
                WHERE Tables.TYPE = 'TABLE'
                ";

            // Tables are cleared first, so any table that no longer exists in the catalog is
            // dropped from the model.
            ClearTables();
            using (IDataReader reader = GetReader(sql)) {
                while (reader.Read()) {
                    // Rows with a null table name are skipped, and the query keeps only rows whose
                    // TYPE is 'TABLE'.
                    if (reader[0] is DBNull)
                        continue;


                    AddTable(new QualifiedName((string)reader["TABLESCHEMA"], (string)reader["TABLENAME"]));
                }
            }
        }
    }
}
