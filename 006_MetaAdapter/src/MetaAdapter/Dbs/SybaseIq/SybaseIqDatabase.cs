/*
 * Adapts the SybaseAsa database model to a SybaseIq engine. Creator registers factories so that
 * EngineType.SybaseIq produces these database and column types. FetchTables rebuilds the table
 * list from a catalog query. The two index methods rebuild index definitions and, after a failure,
 * retry once with isAseCompatible set. GetApproximateTableSizesAsync sizes tables one at a time.
 * Each fetch clears its collection first, so a call replaces earlier results.
 */
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Linq;
using System.Threading.Tasks;
using Meta;
using Meta.Interfaces;
using Meta.Model;
using MetaAdapter.Dbs.SybaseAsa;
using Util;
using Util.Extensions;

namespace MetaAdapter.Dbs.SybaseIq
{
    public class SybaseIqDatabase : SybaseAsaDatabase
    {
        public SybaseIqDatabase(Server parentServer, string name) : base(parentServer, name)
        {
        }

        /// <summary>
        /// Builds a SybaseIqServer from the same info and keeps the info on the database.
        /// </summary>
        public SybaseIqDatabase(ConnInfo info) : this(new SybaseIqServer(info), info.Database)
        {
            Info = info;
        }

        /// <summary>
        /// Overwrites any factory already stored under EngineType.SybaseIq, so calling it again
        /// only re-registers the same factories.
        /// </summary>
        public static new void Creator()
        {
            IDatabase.creators[EngineType.SybaseIq] = connInfo => new SybaseIqDatabase(connInfo);
            TableColumn.Creator[EngineType.SybaseIq] = (engine, colName) => new SybaseIqColumn(colName, engine);
        }

        /// <summary>
        /// Sizes are requested per table, which matches the per-table loop in
        /// GetApproximateTableSizesAsync.
        /// </summary>
        public override ApproximateTableSizesMode ApproximateTableSizesCapability => ApproximateTableSizesMode.SingleTable;

        public override void FetchTables(bool includeViews)
        {
            ClearTables();
            // When includeViews is true, only views are listed; otherwise base and global
            // temporary tables are listed.
            var isViewUserFilter = includeViews ? "'VIEW'" : "'BASE', 'GBL TEMP'";
            var filter = GetSchemaFilter("USER_NAME(t.creator)");

            // The schema filter opens the WHERE clause and the table-type condition is appended as
            // an AND clause; rows are ordered by owner, then name.
            var sqlTables = @"SELECT t.table_name AS object_name, USER_NAME(t.creator) AS object_owner, t.table_type_str AS object_type,
r.remarks as [object_description]
FROM SYS.systab AS t LEFT OUTER JOIN SYS.sysremark AS r ON (r.object_id = t.object_id)
" + filter + @" AND t.table_type_str IN(" + isViewUserFilter + @")
ORDER By 2, 1";

            using (var dr = GetReader(sqlTables))
            {
                while (dr.Read())
                {
                    var owner = dr["object_owner"].ToString();
                    var name = dr["object_name"].ToString();
                    var tableName = new QualifiedName(owner, name);
                    AddTable(tableName);
                }
            }
        }

        public override async Task<(bool Success, TableSizeInformation[] Sizes)> GetApproximateTableSizesAsync(QualifiedName[] tableNames)
        {
            var result = new List<TableSizeInformation>();

            // A null array gives an empty result instead of an exception.
            foreach (var tableName in tableNames ?? Array.Empty<QualifiedName>())
            {
                string expandedTableName = Expanded(tableName);

                try
                {
                    long recordCount = (await ExecuteScalarAsync("SELECT COUNT(*) FROM " + expandedTableName)).ToLong();
                    // Quotes are doubled because the name sits inside the string literal passed to
                    // OBJECT_ID; each page counts as 1024 bytes, so 500 pages report 512000 bytes.
                    var sql = "select sum(page_count) as page_count from SYSIQFILE where table_id IN (select table_id from SYSIQTAB where table_id = OBJECT_ID('" + expandedTableName.Replace("'", "''") + "'))";

                    await using (var dr = GetDbReader(sql))
                    {
                        while (await dr.ReadAsync())
                        {
                            result.Add(new TableSizeInformation
                            {
                                Name = tableName,
                                Bytes = dr["page_count"].ToLong() * 1024,
                                RecordCount = recordCount
                            });
                        }
                    }
                }
                catch (Exception ex)
                {
                    /* Just continue; nothing to do here */
                    Util.Helper.DebugLog(ex, null, "UnableToReadTableSize");
                }
            }

            // A table whose queries fail is logged and left out, so the result can hold fewer
            // entries than tableNames while success is still true.
            return (true, result.ToArray());
        }

        public override void FetchSingleTableIndexes(Table table)
        {
            table.ClearIndexes();
            try
            {
                string sql = this.FetchIndexesSql(table.Name);
                using (var dr = GetReader(sql))
                {
                    while (dr.Read())
                    {
                        DefineIndex(dr, table);
                    }
                }
            }
            catch
            {
                // On the first failure the flag is set and the method runs again, which also
                // clears any indexes defined before the error; a second failure rethrows. Nothing
                // here clears the flag, so later calls start with it set.
                if (!isAseCompatible)
                {
                    isAseCompatible = true;
                    FetchSingleTableIndexes(table);
                }
                else
                {
                    throw;
                }
            }
        }

        public override void FetchAllIndexesAtOnce()
        {
            // Clearing comes first, so a retry after a failure does not duplicate indexes.
            Tables.ForEach(x => x.ClearIndexes());
            try
            {
                string sql = this.FetchIndexesSql(null);
                using (var dr = GetReader(sql))
                {
                    while (dr.Read())
                    {
                        var owner = dr["object_owner"].ToString();
                        var name = dr["object_name"].ToString();
                        // Each row's object_owner and object_name select the table that receives
                        // the index.
                        var table = FindTable(owner, name);
                        DefineIndex(dr, table);
                    }
                }
            }
            catch
            {
                // Same one-time fallback as in FetchSingleTableIndexes.
                if (!isAseCompatible)
                {
                    isAseCompatible = true;
                    FetchAllIndexesAtOnce();
                }
                else
                {
                    throw;
                }
            }
        }

        public override IDatabaseList GetDatabase(ConnInfo connInfo)
        {
            // Returns a SybaseAsaDatabase, not a SybaseIq one, for the given connection info.
            return new SybaseAsaDatabase(connInfo);
        }

        /// <summary>
        /// Get SQL expression for single column criteria.
        /// </summary>
        /// <param name="columnName">Name of the column.</param>
        /// <param name="columnDataType">Column datatype</param>
        /// <param name="targetNotNull">Whether the column is NOT NULL</param>
        /// <param name="collate">Whether collation should be applied</param>
        /// <returns>SQL expression</returns>
        public override string SqlExpressionColumnStringContent(string columnName, ColumnDataType columnDataType, bool targetNotNull, bool collate = false)
        {
            string result = base.SqlExpressionColumnStringContent(columnName, columnDataType, targetNotNull, collate);
            // GUID columns replace the base expression with a CAST to VARCHAR(36); all other types
            // keep the base result.
            return columnDataType.ColumnType == ColumnType.GUID ? "CAST(" + columnName + " AS VARCHAR(36))" : result;
        }
    }
}
