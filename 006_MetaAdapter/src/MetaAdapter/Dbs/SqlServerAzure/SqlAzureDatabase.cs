/*
 * Reads the metadata of a cloud SQL Server database by reusing the SQL Server database class and
 * replacing the queries and steps that differ. The per-table index and foreign-key readers rebuild
 * a table's lists from ordered rows, starting a new entry whenever the column sequence is 1. The
 * all-at-once readers fill the shared IndexInfos and FkInfos lists with one entry per column row.
 * Commands and adapters all run on the parent server's connection, and ReadMetadataAsync drives
 * the full fetch in a fixed stage order, reporting each stage to the caller.
 */
using System.Data;
using System.Data.Common;
using Meta;
using Meta.Interfaces;
using Meta.Model;
using MetaAdapter.Dbs.SqlServer;
using Microsoft.Data.SqlClient;
using Util;

namespace MetaAdapter.Dbs.SqlServerAzure;

public partial class SqlAzureDatabase : SqlDatabase
{
    /// <summary>
    /// When no server is passed, a new SqlAzureServer is built from the same connection info, so
    /// each database made this way owns its own server and connection. The database name always
    /// comes from info.Database.
    /// </summary>
    public SqlAzureDatabase(ConnInfo info, SqlServer.SqlServer? server = null) :
        base(info, server ?? new SqlAzureServer(info), info.Database)
    {
    }

    /// <summary>
    /// Registers this engine's factories in the shared static tables keyed by EngineType.SqlAzure.
    /// It must run before those tables are looked up for this engine, and calling it again just
    /// overwrites the same entries.
    /// </summary>
    public static void Creator()
    {
        IDatabase.creators[EngineType.SqlAzure] = x => new SqlAzureDatabase(x);
        TableColumn.Creator[EngineType.SqlAzure] = (engine, name) =>
            new SqlColumn(name, engine);
    }

    /// <summary>
    /// The database list comes from the shared edition-based query, given the "SQLDB_" prefix.
    /// </summary>
    public override string DatabasesListSql => DatabasesByEditionSql("SQLDB_");

    /// <summary>
    /// Casts the parent server's connection to SqlConnection, which throws InvalidCastException if
    /// that server holds any other kind of connection.
    /// </summary>
    public SqlConnection NativeConnection => (SqlConnection)ParentServer.Connection.DbConnection;

    /// <summary>
    /// Tries the base connect and retries at most once per call. Only a SqlException numbered
    /// 40613, while ConnectAttempts is below 5, leads to a delay of 1000 ms times the current count
    /// and a second attempt whose failure is not caught. Tracing from 0: the first failure waits 0
    /// ms and the count becomes 1. If that retry succeeds the count stays at 1, so the next such
    /// failure waits 1 s. Once the count reaches 5, the error is rethrown at once.
    /// </summary>
    public override void Connect()
    {
        try
        {
            base.Connect();
            // The counter is reset only when the first attempt succeeds, not after a successful
            // retry.
            ConnectAttempts = 0;
        }
        catch (SqlException ex)
        {
            if (ConnectAttempts < 5 && ex.Number == 40613)
            {
                Task.Delay(1000 * ConnectAttempts).Wait();
                ConnectAttempts++;
                base.Connect();
            }
            else
            {
                // Any other error, or a 40613 once five retries have been counted, reaches the
                // caller unchanged with its original stack trace.
                throw;
            }
        }
    }

    /// <summary>
    /// Fills owner, size, creation date, compatibility level and collation from one query, then
    /// adds the data and log files from a second query. If several rows come back, the last row's
    /// values win.
    /// </summary>
    protected override void FetchDatabaseInfo()
    {
        // The database name becomes a quoted literal with each single quote doubled, so a name
        // such as a'b is sent as 'a''b' and the quote stays part of the name.
        string sql = $"{VersionStandard} [name] = '{Name.Name.Replace("'", "''")}'";
        using (var rdr = GetReader(sql))
        {
            while (rdr.Read())
            {
                Owner = rdr["owner"].AsString();
                Size = rdr["Size"].AsString();
                CreationDate = rdr["crdate"].AsString();
                string ver = rdr["Versions"].AsString();
                // The unboxing cast needs the column to arrive as a byte; any other type throws
                // InvalidCastException.
                byte cmpLevel = (byte)rdr["cmptlevel"];
                CompatibilityLevel = Convert.ToInt32(cmpLevel);
                int p = ver.IndexOf(@"Copyright");
                Collation = ver.Substring(p + 10);
                p = Collation.IndexOf(',');
                Collation = Collation.Substring(0, p);
            }
        }

        IDataReader reader = GetReader(VersionStandard2);
        using (reader)
        {
            while (reader.Read())
            {
                string fileType = reader["TYPE"].AsString();
                string fileName = reader["Name"].AsString();
                string filePath = reader["Filename"].AsString();
                string growth = reader["GROWTH"].AsString();
                string maxSize = reader["MAXSIZE"].AsString();
                string unit = reader["computed"].AsString();
                // File types are compared in lower case: rows become data files, log becomes log
                // files, and any other type is skipped.
                if (fileType.ToLower() == @"rows")
                {
                    AddFile(fileName, filePath, growth, maxSize, unit, DbFileUsage.Data);
                }

                if (fileType.ToLower() == @"log")
                {
                    AddFile(fileName, filePath, growth, maxSize, unit, DbFileUsage.Log);
                }
            }
        }
    }

    /// <summary>
    /// Replaces the table's indexes with those read from the catalog. Rows come one per index
    /// column, ordered so each index's columns are consecutive. A row with column sequence 1 opens
    /// a new index, and the following rows add their columns to it.
    /// </summary>
    public override void FetchSingleTableIndexes(Table table)
    {
        table.ClearIndexes();
        string sql = $@"
            SELECT  IDX.[name] AS indexName,
                    IC.[index_column_id] AS colSeq,
                    IDX.[is_unique],
                    IDX.[is_primary_key],
                    IC.[is_descending_key],
                    IDX.[type_desc],
                    COL.[name] AS columnName
            FROM sys.[indexes] IDX WITH(nolock)
            INNER JOIN sys.[index_columns] IC WITH(nolock)
            ON  IDX.[object_id] = IC.[object_id] AND   IDX.[index_id] = IC.[index_id]
            INNER JOIN sys.[columns] COL WITH (nolock)
            ON  IC.[object_id] = COL.[object_id] AND   IC.[column_id] = COL.[column_id]
            WHERE IDX.[object_id] IN (
                SELECT TBL.[object_id] FROM sys.[tables] TBL INNER JOIN sys.[schemas] SCH
                ON TBL.[schema_id] = SCH.[schema_id]
                WHERE {table.Name.SqlCondition(Engine, "SCH.[name]", "TBL.[name]")})
            ORDER BY [indexName], [is_primary_key], [IC].[index_column_id]";
        using var rdr = GetReader(sql);
        // Stays null until the first sequence-1 row, so column rows that arrive before any index
        // has been opened are dropped by the null-conditional call below.
        Meta.Model.Index? index = null;
        while (rdr.Read())
        {
            var indexName = (string)rdr["indexName"];
            if (Convert.ToInt32(rdr["colSeq"]) == 1)
            {
                index = table.AddIndex(indexName);
                if ((bool)rdr["is_unique"])
                {
                    index.Type = IndexType.Unique;
                }

                // Checked after uniqueness, so a primary key that is also unique ends up as
                // Primary.
                if ((bool)rdr["is_primary_key"])
                {
                    index.Type = IndexType.Primary;
                }

                var typeDesc = (string)rdr["type_desc"];
                // Only the exact text NONCLUSTERED maps to BTree; every other type description,
                // clustered included, becomes CoveredColumnStore.
                index.SubType = typeDesc == "NONCLUSTERED" ? IndexSubType.BTree : IndexSubType.CoveredColumnStore;
            }

            // The descending flag is read as an integer: 1 means descending, and anything else
            // means ascending.
            var desc = Convert.ToInt32(rdr["is_descending_key"]) == 1
                ? Meta.Model.Index.IndexDirection.Descending
                : Meta.Model.Index.IndexDirection.Ascending;
            index?.AddColumn(rdr["columnName"].ToString()!, desc);
        }
    }

    /// <summary>
    /// Clears the shared IndexInfos list, refills it with one entry per index-column row across all
    /// tables, and returns a copy as an array; the list keeps its contents afterwards. An index
    /// over three columns therefore appears three times with the same name.
    /// </summary>
    public override TableIndexInfo[] FetchAllIndexes()
    {
        IndexInfos.Clear();
        string sql = $@"SELECT  IDX.[name] AS indexName,
                                IC.[index_column_id] AS colSeq,
                                IDX.[is_unique],
                                IDX.[is_primary_key],
                                IC.[is_descending_key],
                                IDX.[type_desc],
                                COL.[name] AS columnName,
                                SCH.[name] AS schemaName,
                                TBL.[name] AS tableName
                        FROM sys.[indexes] IDX
                        INNER JOIN sys.[index_columns] IC
                        ON  IDX.[object_id] = IC.[object_id] AND   IDX.[index_id] = IC.[index_id]
                        INNER JOIN sys.[columns] COL
                        ON  IC.[object_id] = COL.[object_id] AND   IC.[column_id] = COL.[column_id]
                        INNER JOIN sys.[tables] TBL
                        ON TBL.[object_id] = IDX.[object_id]
                        INNER JOIN sys.[schemas] SCH
                        ON TBL.[schema_id] = SCH.[schema_id]
                        ORDER BY schemaName, TableName";
        using (var rdr = GetReader(sql))
        {
            while (rdr.Read())
            {
                IndexInfos.Add(new TableIndexInfo
                {
                    IndexName = rdr["indexName"].ToString()!,
                    TableName = new QualifiedName(rdr["schemaName"].ToString()!, rdr["tableName"].ToString()!)
                });
            }
        }

        return [.. IndexInfos];
    }

    /// <summary>
    /// Replaces the table's constraints with its foreign keys only. Rows are ordered by key name
    /// and column sequence, so a sequence-1 row opens a new foreign key with its referenced table,
    /// and later rows add column pairs to it.
    /// </summary>
    public override void FetchSingleTableConstraints(Table table)
    {
        string sql = $@"
                SELECT  FK.[NAME] AS constrainName,
                        FK_COL.[constraint_column_id] AS colSeq,
                        FK_COL.[parent_column_id] AS colId,
                        FK_COL.[referenced_column_id] AS refColId,
                        SP.[NAME] AS schemaName,
                        OP.[NAME] AS tableName,
                        SR.[NAME] AS referenceSchemaName,
                        OR1.[NAME] AS referenceTableName,
                        CP.[NAME] AS columnName,
                        CR.[NAME] AS refColumnName
                FROM sys.[foreign_key_columns] FK_COL
                INNER JOIN sys.[objects] AS OP ON OP.[OBJECT_ID] = FK_COL.[parent_object_id]
                INNER JOIN sys.[columns] AS CP ON FK_COL.[parent_object_id] = CP.[OBJECT_ID] AND FK_COL.[parent_column_id] = CP.[column_id]
                INNER JOIN sys.[objects] AS OR1 ON OR1.[OBJECT_ID] = FK_COL.[referenced_object_id]
                INNER JOIN sys.[columns] AS CR ON FK_COL.[referenced_object_id] = CR.[object_id] AND FK_COL.[referenced_column_id] = CR.[column_id]
                INNER JOIN sys.[foreign_keys] AS FK ON FK_COL.[constraint_object_id] = FK.[object_id]
                INNER JOIN sys.[schemas] AS SP ON SP.[schema_id] = OP.[schema_id]
                INNER JOIN sys.[schemas] AS SR ON OR1.[schema_id] = SR.[schema_id]
                WHERE {table.Name.SqlCondition(Engine, "SP.[NAME]", "OP.[NAME]")}
                ORDER BY FK.[NAME], SP.[NAME], OP.[Name], colSeq";
        // The existing constraints are cleared before the query runs, so a failing query leaves
        // the table with no constraints at all.
        table.ClearConstraints();
        using var rdr = GetReader(sql);
        Meta.Model.Constraint? cn = null;
        while (rdr.Read())
        {
            var constrainName = (string)rdr["constrainName"];
            if (Convert.ToInt32(rdr["colSeq"]) == 1)
            {
                cn = table.AddConstraint(constrainName);
                cn.Type = ConstraintType.ForeignKey;
                // A null referenced schema becomes an empty string instead of failing the string
                // cast.
                var refschname = (rdr["referenceSchemaName"] is DBNull)
                    ? string.Empty
                    : (string)rdr["referenceSchemaName"];
                cn.ForeignTableName = new QualifiedName(refschname, rdr["referenceTableName"].ToString()!);
            }

            cn?.AddFkColumn(rdr["columnName"].ToString()!, rdr["refColumnName"].ToString()!);
        }
    }

    /// <summary>
    /// Clears and refills the shared FkInfos list with one entry per foreign-key column row in the
    /// database, then returns a copy as an array. A two-column key therefore yields two entries
    /// with the same names.
    /// </summary>
    public override TableFkInfo[] FetchAllForeignKeys()
    {
        FkInfos.Clear();
        string sql = $@"
                SELECT  FK.[NAME] AS constrainName,
                        FK_COL.[constraint_column_id] AS colSeq,
                        FK_COL.[parent_column_id] AS colId,
                        FK_COL.[referenced_column_id] AS refColId,
                        SP.[NAME] AS schemaName,
                        OP.[NAME] AS tableName,
                        SR.[NAME] AS referenceSchemaName,
                        OR1.[NAME] AS referenceTableName,
                        CP.[NAME] AS columnName,
                        CR.[NAME] AS refColumnName
                FROM sys.[foreign_key_columns] FK_COL
                INNER JOIN sys.[objects] AS OP ON OP.[OBJECT_ID] = FK_COL.[parent_object_id]
                INNER JOIN sys.[columns] AS CP ON FK_COL.[parent_object_id] = CP.[OBJECT_ID] AND FK_COL.[parent_column_id] = CP.[column_id]
                INNER JOIN sys.[objects] AS OR1 ON OR1.[OBJECT_ID] = FK_COL.[referenced_object_id]
                INNER JOIN sys.[columns] AS CR ON FK_COL.[referenced_object_id] = CR.[object_id] AND FK_COL.[referenced_column_id] = CR.[column_id]
                INNER JOIN sys.[foreign_keys] AS FK ON FK_COL.[constraint_object_id] = FK.[object_id]
                INNER JOIN sys.[schemas] AS SP ON SP.[schema_id] = OP.[schema_id]
                INNER JOIN sys.[schemas] AS SR ON OR1.[schema_id] = SR.[schema_id]
                ORDER BY schemaName, tableName, constrainName, referenceSchemaName, referenceTableName, colSeq";
        using (var rdr = GetReader(sql))
        {
            while (rdr.Read())
            {
                var tableName = new QualifiedName(rdr["schemaName"].ToString()!, rdr["tableName"].ToString()!);
                // Here a null schema turns into an empty string through DBNull.ToString rather
                // than an explicit check.
                var refTableName = new QualifiedName(rdr["referenceSchemaName"].ToString()!, rdr["referenceTableName"].ToString()!);
                // Only the constraint name is wrapped with the database's NameComparisonMode,
                // unlike the table names built just above.
                var name = new QualifiedName(rdr["constrainName"].ToString()!, NameComparisonMode);
                FkInfos.Add(new TableFkInfo
                {
                    ConstraintName = name,
                    TableName = tableName,
                    ForeignTableName = refTableName
                });
            }
        }

        return [.. FkInfos];
    }

    /// <summary>
    /// Returns a new database with its own newly built server; this instance's server is not shared
    /// with it.
    /// </summary>
    public override IDatabaseList GetDatabase(ConnInfo connInfo)
    {
        return new SqlAzureDatabase(connInfo);
    }

    /// <summary>
    /// Adapters and commands reuse the parent server's connection rather than opening a new one.
    /// </summary>
    public override DbDataAdapter GetAdapter(string sql)
    {
        return new SqlDataAdapter(sql, NativeConnection);
    }

    public override DbCommand GetCommand(string sql, int timeout = 30)
    {
        // The timeout is in seconds and is 30 unless the caller passes another value.
        return new SqlCommand(sql, NativeConnection) { CommandTimeout = timeout };
    }

    /// <summary>
    /// Runs every metadata stage in a fixed order, calling the callback with each stage just before
    /// it starts and a final status marked done. MetadataFetched stays false throughout and becomes
    /// true only after the last stage returns, so an exception from any stage leaves it false.
    /// </summary>
    public override async Task ReadMetadataAsync(Action<MetadataFetchStatus>? callback, CancellationToken token)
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
        callback?.Invoke(new MetadataFetchStatus(this, MetadataFetchStage.Assembly));
        FetchAssemblies();
        callback?.Invoke(new MetadataFetchStatus(this, MetadataFetchStage.Rule));
        FetchRules();
        callback?.Invoke(new MetadataFetchStatus(this, true));
        MetadataFetched = true;
    }
}
