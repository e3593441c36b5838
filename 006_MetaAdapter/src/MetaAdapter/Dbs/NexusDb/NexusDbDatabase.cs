/*
 * Connects the conversion tool to a NexusDB database and reads its schema from the Sys catalog
 * views. Creator registers the factories for this class and for NexusDbColumn. Connect selects the
 * database on the server's shared connection, opens it and records the version. Every later query,
 * command and adapter runs on that same connection through NativeConnection.
 * ReadTableMetadataAsync loads the table names first and then the per-table details, and each
 * fetch clears its earlier list before refilling it. Drops go through SP_ procedure calls, and
 * typed parameters get their DbType from MapToDbType.
 */
using NexusDB.ADOProvider;
using Meta;
using Meta.Interfaces;
using Meta.Model;
using Util;
using Util.Extensions;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.IO;
using System.Threading.Tasks;
using Index = Meta.Model.Index;
using Constraint = Meta.Model.Constraint;

namespace MetaAdapter.Dbs.NexusDb
{
    public class NexusDbDatabase(Server parentServer, string name) : Database(parentServer, name)
    {
        /// <summary>
        /// Casts the server's shared connection, so it throws InvalidCastException if that
        /// connection is not an NxConnection.
        /// </summary>
        public new NxConnection NativeConnection => (NxConnection)ParentServer.Connection.DbConnection;
        public override bool CanCreateBlankDatabase => false;
        /// <summary>
        /// Builds its own NexusDbServer from the connection info, takes info.Database as the
        /// database name, and keeps the info for later calls such as DatabaseExists and
        /// ReadTableMetadataAsync.
        /// </summary>
        public NexusDbDatabase(ConnInfo info)
            : this(new NexusDbServer(info), info.Database) { Info = info; }

        /// <summary>
        /// Must run before the tool looks up EngineType.NexusDB in either factory table; a second
        /// call replaces the entries instead of adding duplicates.
        /// </summary>
        public static void Creator()
        {
            IDatabase.creators[EngineType.NexusDB] = (Func<ConnInfo, IDatabase>)(a => new NexusDbDatabase(a));
            TableColumn.Creator[EngineType.NexusDB] = static (IEngine engine, string columnName) => new NexusDbColumn(columnName, engine);
        }

        /// <summary>
        /// Always returns an empty list, so no database names are ever offered for this engine.
        /// </summary>
        public Task<string[]> GetDatabaseList()
        {
            return new string[] { }.ToTask();
        }

        /// <summary>
        /// Treats Info.Database as a directory path, and the result is true only when that
        /// directory exists.
        /// </summary>
        public Task<bool> DatabaseExists()
        {
            return Directory.Exists(Info.Database).ToTask();
        }


        /// <summary>
        /// The order matters: the database is chosen on the server connection before it is opened,
        /// and the version is read from the connection just opened.
        /// </summary>
        public override void Connect()
        {
            ParentServer.Connection.UseDatabase(Name.Name);
            GetConnectionFromServer(ParentServer.Connection.DbConnection);
            UpdateVersion();
        }

        private void GetConnectionFromServer(DbConnection connection)
        {
            ParentServer.Connection.DbConnection.Open();
        }

        /// <summary>
        /// Worked example: a version of "3.12.4" splits into three parts, so MinorVersion becomes
        /// 12 and BuildVersion becomes 4. A single-part version leaves both unchanged. A
        /// non-numeric part makes Convert.ToInt32 throw a FormatException.
        /// </summary>
        private void UpdateVersion()
        {
            this.ParentServer.Version = this.NativeConnection.ServerVersion;
            var vParse = this.ParentServer.Version.Split('.');
            if (vParse.Length >= 2)
            {
                this.ParentServer.MinorVersion = Convert.ToInt32(vParse[1]);
            }
            if (vParse.Length >= 3)
            {
                this.ParentServer.BuildVersion = Convert.ToInt32(vParse[2]);
            }
        }

        /// <summary>
        /// Returns the affected-row count from ExecuteNonQuery, running on the shared connection
        /// with the given timeout in seconds.
        /// </summary>
        public override int ExecuteSql(string sqlCommand, int timeout = 30)
        {
            DbCommand command = new NxCommand(sqlCommand);
            command.Connection = this.NativeConnection;
            command.CommandTimeout = timeout;
            return command.ExecuteNonQuery();
        }

        public override void FetchTables(bool includeViews)
        {
            // The existing table list is cleared first, so a repeated fetch does not add each
            // table twice.
            ClearTables();
            // Only catalog rows of TYPE 'U' become tables.
            string sqlCommandTables = @"SELECT TABLE_NAME FROM Sys.tables where TYPE = 'U'";
            using (var reader = GetReader(sqlCommandTables))
            {
                while (reader.Read())
                {
                    var name = new QualifiedName((string)reader["TABLE_NAME"]);
                    AddTable(name);
                }
            }
        }

        public override void FetchSingleTableColumns(Table table, bool includeViews)
        {
            string sqlFetchDetails = @"SELECT fld.NAME AS FIELD_NAME
            ,[TYPE] AS TYPE_NAME
            ,fld.PRECISION AS FIELD_TYPE_PRECISION
            ,fld.SCALE AS FIELD_TYPE_SCALE
            ,fld.CAN_BE_NULL AS IS_NULLABLE
            ,fld.DEFAULT_ IS NOT NULL AS IS_DEFAULT
            ,fld.DEFAULT_ AS FIELD_DEFAULT
            ,tbl.NAME As TABLENAME
            ,'' AS comments
            FROM Sys.Fields fld Left Join Sys.Tables tbl On fld.TABLE_ID = tbl.TABLE_ID 
            WHERE tbl.TYPE = 'U' and (";
            table.ClearColumns();
            // The query text ends with an open "and (", and the table-name condition plus the
            // closing parenthesis completes the WHERE clause.
            using (var reader = GetReader(sqlFetchDetails + table.Name.SqlCondition(this.Engine, "TABLE_NAME") + ")"))
            {
                while (reader.Read())
                {
                    var column = table.AddColumn((string)reader["FIELD_NAME"]);
                    column.Comment = (string)reader["comments"];
                    column.NotNull = !(bool)reader["IS_NULLABLE"];
                    string type = reader["TYPE_NAME"].ToString().ToLower();
                    // The type name is lower-cased before parsing, so it does not matter how the
                    // catalog spells its case.
                    column.ParseTypeName(type);

                    // A default is parsed only when IS_DEFAULT is true, and it is parsed against
                    // the column type just set by ParseTypeName, so these two steps must stay in
                    // this order.
                    if ((bool)reader["IS_DEFAULT"])
                    {
                        column.Default = this.Engine.ParseDefaultValue(Util.Helper.AsString(reader["FIELD_DEFAULT"]), column.DataType.ColumnType);
                    }
                    var precision = reader["FIELD_TYPE_PRECISION"];
                    var scale = reader["FIELD_TYPE_SCALE"];
                    // Size formats other than Standalone take precision and scale from the
                    // catalog. A DBNull value leaves the size that ParseTypeName set.
                    if (column.DataType.Format != DataTypeSizeFormat.Standalone)
                    {
                        if (!(precision is DBNull)) column.DataType.Precision = Convert.ToInt32(precision);
                        if (!(scale is DBNull)) column.DataType.Scale = Convert.ToInt32(scale);
                    }
                }
            }
        }

        public override void FetchSingleTableIndexes(Table table)
        {
            table.ClearIndexes();
            string sqlCommandIndex = @"SELECT INDDESC.NAME AS INDEX_NAME
		            ,TBL.NAME AS TABLE_NAME
		            ,CASE 
			            WHEN INDDESC.PRIMARY_INDEX = 1
				            THEN 'PRIMARY'
			            WHEN INDDESC.UNIQUE_INDEX = 1
				            THEN 'UNIQUE'
			            ELSE 'INDEX'
			            END AS INDEX_TYPE
		            ,INDFLD.NAME AS COLUMN_NAME
		            ,INDFLD.ASCENDING
	            FROM Sys.INDEX_DESCRIPTORS INDDESC
	            JOIN Sys.INDEX_FIELDS INDFLD ON INDDESC.INDEX_ID = INDFLD.INDEX_ID
	            LEFT JOIN Sys.TABLES TBL ON INDDESC.TABLE_ID = TBL.TABLE_ID
	            WHERE ({0})
    
	            UNION
		            SELECT Null AS INDEX_NAME
			            ,tbl.Name AS TABLE_NAME
			            ,'PRIMARY' AS INDEX_TYPE
			            ,fld.NAME AS COLUMN_NAME
			            ,1 As ASCENDING
	            FROM Sys.fields fld
		     
	            LEFT JOIN Sys.tables tbl ON fld.TABLE_ID = tbl.TABLE_ID
	            WHERE fld.INTERNAL_FLAGS = 589824 AND ({0})
    	
	            ORDER BY INDEX_NAME, INDFLD.FIELDPOSITION
            ";
            // Rows are grouped by consecutive INDEX_NAME: a new Index starts only when the name
            // differs from the previous row, so rows of one index must arrive next to each other.
            string lastIndexName = null;
            Index index = null;

            using (var reader = GetReader(string.Format(sqlCommandIndex, table.Name.SqlCondition(this.Engine, "tbl.NAME"))))
            {
                while (reader.Read())
                {
                    string indexName = (string)reader["INDEX_NAME"];
                    if (lastIndexName != indexName)
                    {
                        lastIndexName = indexName;
                        index = table.AddIndex(indexName);
                        // Only PRIMARY becomes IndexType.Primary, and both UNIQUE and plain INDEX
                        // rows become IndexType.Index.
                        index.Type = (string)reader["INDEX_TYPE"] == "PRIMARY" ? IndexType.Primary : IndexType.Index;
                    }
                    // Each row adds one column in catalog order. ASCENDING true gives Ascending,
                    // and anything else gives Descending.
                    index.AddColumn((string)reader["COLUMN_NAME"], (bool)reader["ASCENDING"] ? Index.IndexDirection.Ascending : Index.IndexDirection.Descending );
                }
            }
        }

        public override void FetchSingleTableConstraints(Table table)
        {
            string sqlFetchDetails = @"SELECT PARENT_TABLE.TABLE_NAME AS TABLE_NAME
		            ,FTS.DISPLAY_NAME AS CONSTRAINT_NAME
		            ,CHILD_TABLE.TABLE_NAME AS REFERENCED_TABLE_NAME
		            ,A.DISPLAY_COLUMN_NAME AS FIELD_NAME
		            ,D.DISPLAY_COLUMN_NAME AS REFERENCED_FIELD_NAME
		            ,[FTS].DELETE_RULE
		            ,'' AS UPDATE_RULE
            FROM sys.FOREIGN_KEYS AS FTS,
	            sys.TABLES AS PARENT_TABLE,
	            sys.TABLES AS CHILD_TABLE,
	            sys.FIELDS AS A,
	            sys.CONSTRAINT_FIELDS AS B,
	            sys.FIELDS AS C,
	            sys.CONSTRAINT_FIELDS AS D
            WHERE PARENT_TABLE.TABLE_ID = FTS.TABLE_ID 
            AND CHILD_TABLE.TABLE_ID = FTS.PARENT_TABLE_ID 
            AND FTS.CONSTRAINT_ID = B.CONSTRAINT_ID 
            AND B.FIELD_ID = A.FIELD_ID
            AND PARENT_TABLE.TABLE_ID = A.TABLE_ID 
            AND FTS.CONSTRAINT_ID = D.CONSTRAINT_ID 
            AND D.FIELD_ID = C.FIELD_ID
            AND CHILD_TABLE.TABLE_ID = C.TABLE_ID ";

            // Like the index reader, this groups consecutive rows by constraint name. A two-column
            // foreign key yields two rows with the same name, so it becomes one constraint with
            // two column pairs.
            string lastConstraintName = null;
            Constraint constraint = null;
            table.ClearConstraints();
            using (var reader = GetReader(sqlFetchDetails + " AND " + table.Name.SqlCondition(this.Engine, "PARENT_TABLE.TABLE_NAME")))
            {
                while (reader.Read())
                {
                    string constraintName = (string)reader["CONSTRAINT_NAME"];
                    if (lastConstraintName != constraintName)
                    {
                        lastConstraintName = constraintName;
                        constraint = table.AddConstraint(constraintName);
                        constraint.Type = ConstraintType.ForeignKey;
                        // The referenced table and the delete and update actions are read only
                        // from the first row of each constraint.
                        constraint.ForeignTableName = new QualifiedName((string)reader["REFERENCED_TABLE_NAME"]);
                        constraint.DeleteAction = Constraint.ParseForeignKeyAction(Util.Helper.AsString(reader["DELETE_RULE"]));
                        // The query always returns an empty UPDATE_RULE, so the update action is
                        // whatever ParseForeignKeyAction makes of an empty string.
                        constraint.UpdateAction = Constraint.ParseForeignKeyAction (Util.Helper.AsString(reader["UPDATE_RULE"]));
                    }
                    constraint.AddFkColumn((string)reader["FIELD_NAME"], (string)reader["REFERENCED_FIELD_NAME"]);
                }
            }
        }

        public override TableIndexInfo[] FetchAllIndexes()
        {
            // IndexInfos is cleared and refilled, and ToArray hands the caller a fresh array, so
            // later fetches do not change a result that was already returned.
            this.IndexInfos.Clear();
            string sqlFetchIndexes = @"SELECT INDDESC.NAME AS IndexName, TBL.NAME AS TableName
            FROM Sys.INDEX_DESCRIPTORS INDDESC LEFT JOIN Sys.TABLES TBL ON INDDESC.TABLE_ID = TBL.TABLE_ID
            ";
            using (var reader = GetReader(sqlFetchIndexes, 0))
            {
                while (reader.Read())
                {
                    this.IndexInfos.Add(new TableIndexInfo()
                    {
                        IndexName = reader["IndexName"].ToString(),
                        TableName = new QualifiedName(reader["TableName"].ToString())
                    });
                }
            }
            return this.IndexInfos.ToArray();
        }

        public override TableFkInfo[] FetchAllForeignKeys()
        {
            // One TableFkInfo is added per catalog foreign-key row, across all tables.
            FkInfos.Clear();
            string sqlFetchDetails = "SELECT PARENT_TABLE.TABLE_NAME AS TABLE_NAME" +
            ",FTS.DISPLAY_NAME AS CONSTRAINT_NAME" +
            ",CHILD_TABLE.TABLE_NAME AS REFERENCED_TABLE_NAME" +
            " FROM Sys.foreign_keys AS FTS" +
            ",sys.TABLES AS PARENT_TABLE" +
            ",sys.TABLES AS CHILD_TABLE" +
            " WHERE PARENT_TABLE.TABLE_ID = FTS.TABLE_ID" +
            " AND CHILD_TABLE.TABLE_ID = FTS.PARENT_TABLE_ID";

            using (var reader = GetReader(sqlFetchDetails, 0))
            {
                while (reader.Read())
                {
                    QualifiedName tableName = new QualifiedName(reader["TABLE_NAME"].ToString());
                    QualifiedName otherTable = new QualifiedName(reader["REFERENCED_TABLE_NAME"].ToString());
                    // Only the constraint name uses the database's NameComparisonMode, and the
                    // table names use the default QualifiedName comparison.
                    QualifiedName constraintName = new QualifiedName(reader["CONSTRAINT_NAME"].ToString(), this.NameComparisonMode);
                    FkInfos.Add(new TableFkInfo()
                    {
                        ConstraintName = constraintName,
                        TableName = tableName,
                        ForeignTableName = otherTable
                    });
                }
            }
            return FkInfos.ToArray();
        }

        public override Table NewTable(QualifiedName name)
        {
            return new NexusDbTable(name, this);
        }

        public override async Task ReadTableMetadataAsync(
            Action<MetadataFetchStatus> callback,
            System.Threading.CancellationToken token)
        {
            // MetadataFetched stays false until every stage has finished, so an exception or
            // cancellation part-way leaves it false. The callback is optional, and the stage
            // reports are skipped when it is null.
            await Task.Run(async () =>
            {
                this.MetadataFetched = false;
                callback?.Invoke(new MetadataFetchStatus(this, MetadataFetchStage.Table));
                FetchTables(this.Info.IncludeViews);
                await FetchEachTableDetailsAsync(callback, token, null);
                callback?.Invoke(new MetadataFetchStatus(this, true));
                this.MetadataFetched = true;
            }, token);

        }

        public override DbDataAdapter GetAdapter(string sql)
        {
            return new NxDataAdapter(sql, this.NativeConnection);
        }

        /// <summary>
        /// Always throws, so callers must not ask this engine for a command builder.
        /// </summary>
        public override DbCommandBuilder GetCommandBuilder(DbDataAdapter adapter)
        {
            throw new NotImplementedException("The SAP Anywhere SQL does not use DbCommandBuilder objects to execute INSERT OR MODIFY statements.");
        }

        public override DbCommand GetCommand(string sql, int timeout = 30)
        {
            return new NxCommand(sql, this.NativeConnection) { CommandTimeout = timeout };
        }

        public override DbParameter GetParameter(CommandParameter parameter)
        {
            return new NxParameter(parameter.Name, parameter.Value);
        }

        public override string ParameterPlaceholder(int index) => $"@{index}";

        public override string ParameterName(int index) => $"@{index}";

        public override string DropTableDdl(QualifiedName tableName)
        {
            return @"SP_DROPTABLE " + Expanded(tableName) + ";";
        }

        /// <summary>
        /// Connects first if needed, and always disconnects at the end, even if it was already
        /// connected before the call.
        /// </summary>
        public override void DropDatabase()
        {
            if (!Connected) Connect();
            // Switches the session to root before the drop, so the session is no longer on the
            // database being removed.
            ExecuteSql("USE root");
            // Single quotes in the name are doubled inside the literal; for example, ab'c becomes
            // 'ab''c'.
            ExecuteSql("SP_DROPDATABASE '" + Name.Name?.Replace("'", "''") + "'");
            if (Connected) Disconnect();
        }

        /// <summary>
        /// Ordinary indexes use the base DDL. A primary index is removed by turning the table's
        /// primary key off instead of dropping an index by name.
        /// </summary>
        public override string DropIndexDdl(Index index)
        {
            if (!index.IsPrimary)
            {
                return base.DropIndexDdl(index);
            }

            return $"SP_PRIMARYKEY OFF {Expanded(index.TableName)};";
        }
        public override LoadMode OptimalLoadMode(IEnumerable<ColumnDataType> dataTypes)
        {
            // Multi-row VALUES loading is chosen for every table, whatever its column types are.
            return LoadMode.MultiRowValues;
        }

        protected override DbParameter GetParameter(string name, ParameterDirection direction, ColumnType dataType, int size)
        {
            // The ColumnType is mapped through MapToDbType, so an unmapped type throws here before
            // any parameter is created.
            return new NxParameter(name, MapToDbType(dataType), (object)size) { Direction = direction };
        }

        public override string SqlExpressionColumnStringContent(string columnName, ColumnDataType columnDataType, bool targetNotNull, bool collate = false)
        {
            var norm = base.SqlExpressionColumnStringContent(columnName, columnDataType, targetNotNull, collate);

            if (columnDataType.ColumnType != ColumnType.DOUBLE)
                return norm;

            // Only DOUBLE columns are wrapped; FLOAT and all other types return the base
            // expression unchanged. For example, a base expression x becomes CAST(x AS
            // VARCHAR(1000))||x.
            return $"CAST({norm} AS VARCHAR(1000))||{norm}";
        }
        /// <summary>
        /// Any ColumnType not listed here makes the switch expression throw
        /// SwitchExpressionException. Note that unsigned UI1 widens to Int16 and UI3 to Int32,
        /// while TIMESPAN and INTERVAL both map to Double.
        /// </summary>
        static DbType MapToDbType(ColumnType type)
        {
            return type switch
            {
                ColumnType.NCHAR or ColumnType.NVARCHAR or ColumnType.TEXT or ColumnType.NTEXT or ColumnType.CHAR or ColumnType.VARCHAR or ColumnType.ROWID_ora or ColumnType.UROWID_ora or ColumnType.LONG_ora => DbType.String,
                ColumnType.SMALLMONEY_mssql or ColumnType.MONEY_FRAC2 or ColumnType.MONEY_FRAC4 or ColumnType.DECIMAL => DbType.Decimal,
                ColumnType.SMALLDATETIME_mssql or ColumnType.DATETIME2_mssql or ColumnType.DATETIME or ColumnType.TIMESTAMP or ColumnType.TIMESTAMP_BIN => DbType.DateTime,
                ColumnType.TIME => DbType.Time,
                ColumnType.DATE => DbType.Date,
                ColumnType.I1 or ColumnType.I2 => DbType.Int16,
                ColumnType.UI1 => DbType.Int16,
                ColumnType.I3 or ColumnType.I4 or ColumnType.YEAR => DbType.Int32,
                ColumnType.UI2 => DbType.UInt16,
                ColumnType.UI3 => DbType.Int32,
                ColumnType.UI4 => DbType.UInt32,
                ColumnType.I8 => DbType.Int64,
                ColumnType.UI8 => DbType.UInt64,
                ColumnType.DOUBLE or ColumnType.FLOAT => DbType.Double,
                ColumnType.GUID => DbType.Guid,
                ColumnType.BLOB or ColumnType.BINARY or ColumnType.VARBINARY or ColumnType.IMAGE_mssql => DbType.Binary,
                ColumnType.LONG_RAW_ora or ColumnType.RAW_ora => DbType.Binary,
                ColumnType.NVARCHARMAX_mssql or ColumnType.VARCHARMAX_mssql or ColumnType.XML => DbType.String,
                ColumnType.BOOLEAN or ColumnType.BIT => DbType.Boolean,
                ColumnType.TIMESPAN => DbType.Double,
                ColumnType.INTERVAL => DbType.Double,
            };
        }
    }
}
