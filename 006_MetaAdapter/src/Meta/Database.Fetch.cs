/*
 * The metadata-fetch section of Database that IDatabase declares and the adapters
 * override: the index and foreign-key listings, the all-tables fetches (which by default go table by
 * table through the FetchSingleTable hooks), record counts and sizes, index and partition DDL, and
 * the capabilities an engine without its own override doesn't have (bulk loading, direct writers,
 * creating or dropping a database), which say so.
 */
using System.Collections.Immutable;
using System.Data;
using System.Text;
using Meta.Cdc;
using Meta.Extensions;
using Meta.Interfaces;
using Meta.Loader;
using Meta.Model;
using Meta.Partitioning;
using Meta.Writer;
using Util;

namespace Meta
{
    public abstract partial class Database
    {
        #region Metadata fetch

        public List<TableIndexInfo> IndexInfos { get; } = [];

        public List<TableFkInfo> FkInfos { get; } = [];

        public virtual ImmutableHashSet<string> ReservedColumnNames => reservedColumnNames;

        public virtual void FetchAllTableColumnsAtOnce()
        {
            foreach (var table in Tables.ToArray()) FetchSingleTableColumns(table, true);
        }

        public virtual void FetchAllIndexesAtOnce()
        {
            foreach (var table in Tables.ToArray()) FetchSingleTableIndexes(table);
        }

        public virtual void FetchAllConstraintsAtOnce()
        {
            foreach (var table in Tables.ToArray()) FetchSingleTableConstraints(table);
        }

        /// <summary>Lists the indexes of the loaded tables into IndexInfos.</summary>
        public virtual TableIndexInfo[] FetchAllIndexes()
        {
            IndexInfos.Clear();
            foreach (var table in Tables)
                foreach (var index in table.Indexes)
                    IndexInfos.Add(new TableIndexInfo(table.Name, index.Name));
            return IndexInfos.ToArray();
        }

        /// <summary>Lists the foreign keys of the loaded tables into FkInfos.</summary>
        public virtual TableFkInfo[] FetchAllForeignKeys()
        {
            FkInfos.Clear();
            foreach (var table in Tables)
                foreach (var fk in table.ForeignKeys)
                    FkInfos.Add(new TableFkInfo(fk.Name, table.Name, fk.ForeignTableName));
            return FkInfos.ToArray();
        }

        /// <summary>
        /// Lists the indexes that a catalog query returns into IndexInfos: one entry per
        /// TABLE_SCHEM, TABLE_NAME and INDEX_NAME, however many column rows an index has.
        /// </summary>
        protected TableIndexInfo[] FetchAllIndexes(string sql)
        {
            IndexInfos.Clear();
            using var rdr = GetReader(sql);
            while (rdr.Read())
            {
                var info = new TableIndexInfo(new QualifiedName(TrimmedField(rdr, "TABLE_SCHEM"), TrimmedField(rdr, "TABLE_NAME")), TrimmedField(rdr, "INDEX_NAME"));
                if (!IndexInfos.Contains(info)) IndexInfos.Add(info);
            }
            return IndexInfos.ToArray();
        }

        /// <summary>
        /// Lists the foreign keys that a catalog query returns into FkInfos: CONSTRAINT_NAME on
        /// TABLE_SCHEM.TABLE_NAME, referring to REFTABSCHEMA.REFTABNAME.
        /// </summary>
        protected TableFkInfo[] FetchAllForeignKeys(string sql)
        {
            FkInfos.Clear();
            using var rdr = GetReader(sql);
            while (rdr.Read())
            {
                var info = new TableFkInfo(new QualifiedName(TrimmedField(rdr, "CONSTRAINT_NAME")),
                    new QualifiedName(TrimmedField(rdr, "TABLE_SCHEM"), TrimmedField(rdr, "TABLE_NAME")),
                    new QualifiedName(TrimmedField(rdr, "REFTABSCHEMA"), TrimmedField(rdr, "REFTABNAME")));
                if (!FkInfos.Contains(info)) FkInfos.Add(info);
            }
            return FkInfos.ToArray();
        }

        /// <summary>The trimmed text of a named column of the current row; null when the value is null.</summary>
        private static string? TrimmedField(IDataReader rdr, string name)
        {
            var value = rdr[name];
            return value is DBNull ? null : value.ToString()?.Trim();
        }

        /// <summary>Fetches one table's columns, indexes and constraints, for FetchTableDetailsAsync.</summary>
        protected virtual Task FetchTableColumnMetadata(Table table) => Task.Run(() =>
        {
            FetchSingleTableColumns(table, true);
            FetchSingleTableIndexes(table);
            FetchSingleTableConstraints(table);
        });

        private IEnumerable<Table> TablesFiltered(QualifiedName? tableNameFilter) =>
            tableNameFilter == null ? Tables.ToArray() : FindTable(tableNameFilter) is { } table ? [table] : [];

        /// <summary>Clears the indexes of one table, or of all tables without a filter, before they are fetched again.</summary>
        protected void IndexesClear(QualifiedName? tableNameFilter = null)
        {
            foreach (var table in TablesFiltered(tableNameFilter)) table.ClearIndexes();
        }

        protected void ColumnsClear(QualifiedName? tableNameFilter = null)
        {
            foreach (var table in TablesFiltered(tableNameFilter)) table.ClearColumns();
        }

        protected void ConstraintsClear(QualifiedName? tableNameFilter = null)
        {
            foreach (var table in TablesFiltered(tableNameFilter)) table.ClearConstraints();
        }

        protected void PartitioningClear(QualifiedName? tableNameFilter = null)
        {
            foreach (var table in TablesFiltered(tableNameFilter)) table.PartitioningClear();
        }

        /// <summary>Finds a column of a table; a missing one is logged with the context and gives false.</summary>
        protected static bool TryGetColumn(Table table, string columnName, out TableColumn? column, string context = null)
        {
            column = table.FindColumn(columnName.Trim());
            if (column == null)
                Util.Helper.DebugLog($"{context}: no column {columnName} in {table.Name}", nameof(TryGetColumn));
            return column != null;
        }

        public virtual Task FetchPartitioning(QualifiedName? tableNameFilter = null) => Task.CompletedTask;

        public virtual Task<(QualifiedName Table, string Type, string[] Columns)[]> FetchDistributionPolicies(QualifiedName? tableNameFilter = null) =>
            Task.FromResult(Array.Empty<(QualifiedName Table, string Type, string[] Columns)>());

        /// <summary>
        /// A filter on catalog columns for the given tables, or null for none: the names as an IN
        /// list, or, with a schema column, one schema-and-name pair per table.
        /// </summary>
        protected virtual StringBuilder? GetTableFilterSql(QualifiedName[]? tableNames, string nameColumn, string? schemaColumn = null)
        {
            if (tableNames == null || tableNames.Length == 0) return null;
            string Literal(string? value) => "'" + Engine.Escape(value ?? string.Empty) + "'";
            var sb = new StringBuilder();
            if (schemaColumn == null)
            {
                sb.Append(nameColumn).Append(" IN (").AppendJoin(", ", tableNames.Select(a => Literal(a.Name))).Append(')');
                return sb;
            }
            sb.AppendJoin(" OR ", tableNames.Select(a => a.HasParent()
                ? $"({schemaColumn} = {Literal(a.Parent)} AND {nameColumn} = {Literal(a.Name)})"
                : $"({nameColumn} = {Literal(a.Name)})"));
            return sb;
        }

        /// <summary>Runs a query and loads its rows into a DataTable.</summary>
        public DataTable ExecuteDataTable(string sql, int timeout = 30)
        {
            using var reader = GetReader(sql, timeout);
            var table = new DataTable();
            table.Load(reader);
            return table;
        }

        #endregion

        #region Counts and sizes

        public virtual ApproximateTableSizesMode ApproximateTableSizesCapability => ApproximateTableSizesMode.None;

        public virtual Task<(bool Success, TableSizeInformation[] Sizes)> GetApproximateTableSizesAsync(QualifiedName[]? tableNames = null) =>
            Task.FromResult((false, Array.Empty<TableSizeInformation>()));

        /// <summary>
        /// Reads the sizes that a catalog query returns, one row per table: the schema
        /// (table_schem or creator), the name (table_name or name), the record count (record_count
        /// or row_count) and the bytes (storage_length or data_length). A failing query gives
        /// (false, []) unless throwOnError is set, so a caller can try another query.
        /// </summary>
        protected async Task<(bool Success, TableSizeInformation[] Sizes)> GetApproximateTableSizesAsync(string sql, bool throwOnError)
        {
            try
            {
                var sizes = new List<TableSizeInformation>();
                using var rdr = await GetReaderAsync(sql);
                var columns = Enumerable.Range(0, rdr.FieldCount).Select(i => rdr.GetName(i)).ToArray();
                int Ordinal(params string[] names) =>
                    Array.FindIndex(columns, c => names.Any(n => string.Equals(c, n, StringComparison.OrdinalIgnoreCase)));
                int schema = Ordinal("table_schem", "creator"), name = Ordinal("table_name", "name");
                int records = Ordinal("record_count", "row_count"), bytes = Ordinal("storage_length", "data_length");
                long? Number(int ordinal) => ordinal < 0 || rdr.IsDBNull(ordinal) ? null : Convert.ToInt64(rdr.GetValue(ordinal));
                while (rdr.Read())
                {
                    sizes.Add(new TableSizeInformation
                    {
                        Name = new QualifiedName(schema < 0 || rdr.IsDBNull(schema) ? null : rdr.GetValue(schema).ToString()?.Trim(),
                            rdr.GetValue(name).ToString()?.Trim()),
                        RecordCount = Number(records),
                        Bytes = Number(bytes),
                    });
                }
                return (true, sizes.ToArray());
            }
            catch (Exception) when (!throwOnError)
            {
                return (false, Array.Empty<TableSizeInformation>());
            }
        }

        public virtual async Task<long> GetTableRecordCountAsync(QualifiedName tableName, string? whereClause = null, int timeout = 30)
        {
            var sql = $"SELECT COUNT(*) FROM {Expanded(tableName)}";
            if (!string.IsNullOrWhiteSpace(whereClause)) sql += " WHERE " + whereClause;
            return Convert.ToInt64(await ExecuteScalarAsync(sql, timeout));
        }

        #endregion

        #region Columns, indexes, constraints and triggers

        public virtual string ColumnCommentSql(QualifiedName tableName, string columnName, string comment) => null;

        /// <summary>Large objects can't be ordered by; every other type can.</summary>
        public virtual bool IsColumnTypeSortable(ColumnType columnType) => !columnType.IsLargeObject();

        public virtual string IndexSql(QualifiedName tableName, string indexName, IndexColumn[] indexColumns, IndexType type, IndexSubType subType) =>
            AnsiCompatibleIndexSql(tableName, indexName, indexColumns, type);

        public virtual string IndexSql(Model.Index index) => IndexSql(index.TableName, index.Name, index.Columns, index.Type, index.SubType);

        public virtual string AnsiCompatibleIndexSql(QualifiedName tableName, string indexName, IndexColumn[] indexColumns, IndexType type)
        {
            var unique = type is IndexType.Unique or IndexType.Primary ? "UNIQUE " : string.Empty;
            var columns = string.Join(", ", indexColumns.Select(c => Expanded(c.Name) + (c.SortDirection == Model.Index.IndexDirection.Descending ? " DESC" : string.Empty)));
            return $"CREATE {unique}INDEX {Expanded(indexName)} ON {Expanded(tableName)} ({columns})";
        }

        public virtual string GetIndexDdl(Model.Index index) => IndexSql(index);

        public virtual string DropIndexDdl(Model.Index index) => $"DROP INDEX {Expanded(index.Name)}";

        public virtual async Task<Result> IndexCreate(Model.Index index)
        {
            try
            {
                await ExecuteSqlAsync(IndexSql(index));
                return Result.Successful;
            }
            catch (Exception ex)
            {
                return Result.Failure(ex);
            }
        }

        public virtual Task<ResultTuple> DisableIndexAsync(QualifiedName tableName, string ixName) =>
            Task.FromResult(ResultTuple.Failure($"{Engine} can't disable an index"));

        public virtual Task<ResultTuple> EnableIndexAsync(QualifiedName tableName, string ixName) =>
            Task.FromResult(ResultTuple.Failure($"{Engine} can't enable an index"));

        /// <summary>Checks with one grouping query that no two rows of a table share the key columns.</summary>
        protected virtual async Task<ResultTuple> VerifyColumnsAsync(QualifiedName tableName, TableColumn[] keyColumns, string[] columnNames)
        {
            var columns = string.Join(", ", columnNames.Select(Expanded));
            var duplicates = await ExecuteScalarAsync($"SELECT COUNT(*) FROM (SELECT {columns} FROM {Expanded(tableName)} GROUP BY {columns} HAVING COUNT(*) > 1) d", 0);
            return Convert.ToInt64(duplicates) == 0
                ? ResultTuple.Success
                : ResultTuple.Failure($"{tableName} has rows that share the values of {string.Join(", ", columnNames)}.", nameof(VerifyColumnsAsync));
        }

        /// <summary>Checks that no two rows share the key columns.</summary>
        public virtual Task<ResultTuple> CheckUniquenessAsync(QualifiedName tableName, TableColumn[] keyColumns) =>
            EnsureUniqueTableRowsAsync(tableName, keyColumns);

        public virtual void DisableTableTriggers(QualifiedName tableName) { }

        public virtual void EnableTableTriggers(QualifiedName tableName) { }

        public virtual string DropUDTDdl(QualifiedName udtName) => $"DROP TYPE {Expanded(udtName)}";

        #endregion

        #region Partitions

        public virtual string PartitioningDdl(IPartitioningDescriptor descriptor, IReadOnlyCollection<string> targetColumnNames) => string.Empty;

        public virtual string[] PartitioningWhereExpressions(IPartitioningDescriptor descriptor) => [];

        #endregion

        #region Loading

        public virtual IBulkLoader NewBulkLoader(BulkLoaderSettings settings) =>
            throw new NotSupportedException($"{Engine} has no bulk loader");

        public virtual IDirectDataWriter GetDirectTableWriter(ConnInfo info, QualifiedName tableName, LoaderColumnInfo[] columns, DirectTableWriterInfo writerInfo, string tableCommentSql) =>
            throw new NotSupportedException($"{Engine} has no direct table writer");

        public virtual IDirectDataWriter GetDirectTableWriter(ConnInfo info, Stream writeStream, Encoding encoding, LoaderColumnInfo[] columns, EngineType? targetEngine = null) =>
            throw new NotSupportedException($"{Engine} has no direct stream writer");

        public virtual ValueTask<Result> ProcessTableLoadFinished(QualifiedName tableName, IEnumerable<LoaderColumnInfo>? columns = null, long recordCount = 0) =>
            Result.SuccessfulValueTask;

        public virtual async Task<IDataReader> GetProcedureReader(QualifiedName procName, Parameter[] parameters, int timeout = 30) =>
            throw new NotSupportedException($"{Engine} can't read a procedure's result");

        public virtual Task<IDataReader> GetFunctionReader(string commandText, CommandParameter[] parameters, bool returnsRefCursor = false) =>
            GetReaderAsync(commandText, 30, parameters);

        #endregion

        #region Databases

        /// <summary>A database of the same engine for other connection settings.</summary>
        public virtual IDatabaseList GetDatabase(ConnInfo connInfo) => throw new NotSupportedException($"{Engine} can't list databases");

        public virtual Task<ResultTuple> CreateDatabaseAsync(ConnInfo info, Action<(string started, string succeeded)>? callback = null) =>
            Task.FromResult(ResultTuple.Failure($"{Engine} can't create a database"));

        public virtual void DropDatabase() => throw new NotSupportedException($"{Engine} can't drop a database");

        #endregion
    }
}
