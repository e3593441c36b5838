    /*
     * Reads index definitions and per-partition table sizes for the Aps engine from its system
     * catalog views and registers the factories that create its database and column objects. Size
     * reads stream rows into size records keyed by a qualified name. Both index readers share one
     * query and one grouping rule: consecutive rows with the same index name are columns of one
     * index, and a change of name starts a new one. Indexes are cleared before reading, so each
     * fetch replaces what the table held rather than adding to it.
     */
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Linq;
    using System.Text;
    using System.Threading.Tasks;
    using Meta;
    using Meta.Engines;
    using Meta.Extensions;
    using Meta.Interfaces;
    using Meta.Model;
    using MetaAdapter.Dbs.SqlServer;
    using Util.Extensions;
    using Index = Meta.Model.Index;

namespace MetaAdapter.Dbs.SqlServerAps
{
    public class ApsDatabase : SqlDatabase
    {
        public ApsDatabase(ConnInfo info) : base(info, new ApsServer(info))
        {
        }
    
        /// <summary>
        /// Registers factories in the shared static maps keyed by EngineType.Aps, so it must run
        /// before an Aps connection or column is created through those maps.
        /// </summary>
        public static void Creator()
        {
            IDatabase.creators[EngineType.Aps] = info => new ApsDatabase(info);
            TableColumn.Creator[EngineType.Aps] = (engine, name) => new ApsColumn(name, engine);
        }
    
        public override bool SupportsDistribution => true;
        public override bool SupportsIndexes => true;
        public override bool SupportsForeignKeys => false;

        public override ApproximateTableSizesMode ApproximateTableSizesCapability =>
            ApproximateTableSizesMode.AllTables;

        public override async Task<(bool Success, TableSizeInformation[] Sizes)> GetApproximateTableSizesAsync(
            QualifiedName[] tableNames)
        {
            // Each table name is matched on the object name and schema name columns, so only the
            // requested tables are returned.
            StringBuilder tableFilter = GetTableFilterSql(tableNames, "obj.[name]", "sc.[name]");

            // Rows are grouped per table and partition, so a table with four partitions yields
            // four size records. The byte count is reserved pages times 8192, converted to BIGINT
            // before the multiply so large tables stay in range: 3 pages give 24576 bytes.
            string sql = $@"SELECT tc.[name] AS table_name, sc.[name] AS schema_name,
       pstat.partition_number AS [partition],
       CONVERT(BIGINT, SUM(pstat.[reserved_page_count])) * 8192 AS bytes,
       SUM(pstat.[row_count]) AS record_count
FROM sys.objects AS obj
JOIN sys.tables AS tc ON tc.[object_id] = obj.[object_id]
JOIN sys.schemas AS sc ON sc.[schema_id] = tc.[schema_id]
JOIN sys.dm_db_partition_stats AS pstat ON pstat.[object_id] = obj.[object_id]
WHERE obj.[type] = 'U' AND {tableFilter}
GROUP BY tc.[name], sc.[name], pstat.partition_number;";

            List<TableSizeInformation> sizes = new List<TableSizeInformation>();

            var reader = GetDbReader(sql);
            try
            {
                while (await reader.ReadAsync())
                {
                    // The name is normalised with the database's name comparison mode, so later
                    // lookups compare names the same way the engine does.
                    QualifiedName name = QualifiedName.ParsedCaseSensitivity(
                        new QualifiedName(reader["schema_name"].ToString(), reader["table_name"].ToString()),
                            NameComparisonMode);

                    sizes.Add(new TableSizeInformation
                        {
                            Name = name,
                            Bytes = reader["bytes"].ToLong(),
                            RecordCount = reader["record_count"].ToLong(),
                            Partition = reader["partition"].ToInteger()
                        });
                }
            }
            finally
            {
                // Disposal runs in finally, so the reader is released even when a read or
                // conversion throws partway through.
                if (reader != null)
                    await reader.DisposeAsync();
            }

            // Always reports the request as handled, even when no rows matched and the array is
            // empty.
            return (true, sizes.ToArray());
        }

        /// <summary>
        /// With a null name the WHERE clause is left out and indexes of every table in the database
        /// are returned. Rows come one per index column.
        /// </summary>
        private string GetIndexesSelect(QualifiedName name) =>
            $@"SELECT s.[name] AS table_schema, obj.[name] AS table_name, i.[name] AS index_name,
       i.[type] AS index_type, i.is_unique, i.is_primary_key,
       c.is_descending_key, col.[name] AS column_name
FROM sys.indexes AS i
JOIN sys.objects AS obj ON obj.[object_id] = i.[object_id]
JOIN sys.schemas AS s ON s.[schema_id] = obj.[schema_id]
JOIN sys.index_columns AS c ON c.[object_id] = i.[object_id] AND c.index_id = i.index_id
JOIN sys.columns AS col ON col.[object_id] = c.[object_id] AND col.column_id = c.column_id
{(name != null ? "WHERE " + name.SqlCondition(Engine, "s.[name]", "obj.[name]") : null)}
ORDER BY s.[name], obj.[name], i.index_id, c.is_included_column, c.key_ordinal, c.index_column_id;";
    
        /// <summary>Query for each table</summary>
        public override void FetchSingleTableIndexes(Table table)
        {
            string sql = GetIndexesSelect(table.Name);
            // Existing indexes are cleared first, so a repeated fetch does not duplicate them.
            table.ClearIndexes();
    
            IDataReader reader = GetReader(sql);
            try
            {
                Index index = null;
                string previousIndex = null;
                bool isColumn;

                while (reader.Read())
                {
                    // True when this row's index name differs from the previous row's, which marks
                    // the first row of a new index.
                    isColumn = reader["index_name"].ToString() != previousIndex;

                    if (isColumn)
                    {
                        previousIndex = reader["index_name"].ToString();
                        index = table.AddIndex(previousIndex);
                        // Maps the catalog's numeric index type to a subtype; any unlisted code
                        // becomes Invalid rather than failing.
                        index.SubType = reader["index_type"].ToInteger() switch
                        {
                            1 => IndexSubType.Clustered,
                            2 => IndexSubType.NonClusteredUnique,
                            3 => IndexSubType.Xml,
                            4 => IndexSubType.Spatial,
                            5 => IndexSubType.ClusteredColumnStore,
                            6 => IndexSubType.NonClusteredColumnStore,
                            7 => IndexSubType.NonClusteredHash,
                            _ => IndexSubType.Invalid
                        };
    
                        if (reader["is_unique"].ToInteger() == 1)
                            index.Type = IndexType.Unique;
    
                        // Checked after the unique flag, so a primary key that is also unique ends
                        // up typed as Primary.
                        if (reader["is_primary_key"].ToInteger() == 1)
                            index.Type = IndexType.Primary;
                        
                        }

                    bool descending = reader["is_descending_key"].ToInteger() == 1;
                    string columnName = reader["column_name"].ToString();
    
                    // Every row, including the one that opened the index, adds one column, so a
                    // two-column index takes two rows.
                    index?.AddColumn(columnName, descending ? Index.IndexDirection.Descending : Index.IndexDirection.Ascending);
                }
            }
            finally
            {
                reader?.Dispose();
            }
        }

        public override void FetchAllIndexesAtOnce()
        {
            string sql = GetIndexesSelect(null);
    
            // All indexes are cleared up front because the single query refills every table at
            // once.
            foreach (Table table in Tables)
                table.ClearIndexes();
    
            using IDataReader reader = GetReader(sql);
            {
                Table table = null;
                Index index = null;
                
                QualifiedName previousTableName = new QualifiedName();
                string previousIndex = null;
                bool isColumn;

                while (reader.Read())
                {
                    QualifiedName tableName = new QualifiedName(reader["table_schema"].ToString(), reader["table_name"].ToString());
                    string indexName = reader["index_name"].ToString();
    
                    // Looks up the table only when the table name changes. For an unknown table
                    // the row is skipped and the previous name is not updated, so each of its rows
                    // repeats the lookup and is skipped too.
                    if (tableName != previousTableName)
                    {
                        table = FindTable(tableName);
    
                        if (table == null) continue;
                        previousTableName = tableName;
                        previousIndex = null;
                    }
    
                    // Same grouping rule as in the single-table reader.
                    isColumn = indexName != previousIndex;

                    if (isColumn)
                    {
                        previousIndex = indexName;
                        index = table.AddIndex(previousIndex);
                        index.SubType = reader["index_type"].ToInteger() switch
                        {
                            1 => IndexSubType.Clustered,
                            2 => IndexSubType.NonClusteredUnique,
                            3 => IndexSubType.Xml,
                            4 => IndexSubType.Spatial,
                            5 => IndexSubType.ClusteredColumnStore,
                            6 => IndexSubType.NonClusteredColumnStore,
                            7 => IndexSubType.NonClusteredHash,
                            _ => IndexSubType.Invalid
                        };
    
                        if (reader["is_unique"].ToInteger() == 1)
                            index.Type = IndexType.Unique;
    
                        if (reader["is_primary_key"].ToInteger() == 1)
                            index.Type = IndexType.Primary;
                        
                        }

                    bool descending = reader["is_descending_key"].ToInteger() == 1;
                    string columnName = reader["column_name"].ToString();
                    
                    index?.AddColumn(columnName, descending ? Index.IndexDirection.Descending : Index.IndexDirection.Ascending);
                }
            }
        }

        /// <summary>
        /// Constraints are not read for this engine.
        /// </summary>
        public override void FetchSingleTableConstraints(Table table) { }

        /// <summary>
        /// Returns a new Aps database for the given connection details, with its own server object.
        /// </summary>
        public override IDatabaseList GetDatabase(Meta.ConnInfo connInfo)
        {
            return new ApsDatabase(connInfo);
        }
    }
    
    /// <summary>
    /// A SQL Server server object set up with the Aps engine, so it produces SQL for that engine.
    /// </summary>
    public class ApsServer : SqlServer.SqlServer
    {
        public ApsServer(ConnInfo info) : base(info, new ApsEngine())
        {
        }
    }
}
