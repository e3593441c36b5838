/*
 * Adapts the Postgres database layer to CockroachDB. Creator registers factories for this engine's
 * databases and columns. The class then overrides the catalog queries: table sizes come from
 * pg_class estimates, and column metadata comes from information_schema. Both queries skip
 * internal schemas, partitions and non-ordinary relations. Parts of the SQL depend on
 * ParentServer.MajorVersion.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using Meta;
using Meta.Interfaces;
using Meta.Model;
using MetaAdapter.Dbs.Postgres;
using Util;
using Util.Extensions;
using static System.Convert;

namespace MetaAdapter.Dbs.CockroachDb
{
    public class CockroachDatabase : PostgresDatabase
    {
        public CockroachDatabase(ConnInfo info, Server parentServer) : base(info, parentServer) {}

        /// <summary>
        /// Builds its own CockroachServer from the same info to act as parent.
        /// </summary>
        public CockroachDatabase(ConnInfo info) : this(info, new CockroachServer(info)) { }

        /// <summary>
        /// Must run before the factories are looked up by EngineType.CockroachDB. The column
        /// factory passes its two arguments to CockroachColumn in reverse order.
        /// </summary>
        public static void Creator()
        {
            IDatabase.creators[EngineType.CockroachDB] = a => new CockroachDatabase(a);
            TableColumn.Creator[EngineType.CockroachDB] = (a, b) => new CockroachColumn(b, a);
        }


        public override Task<ResultTuple> CreateDatabaseAsync(ConnInfo info, Action<(string started, string succeeded)> callback = null)
        {
            // Both the database name and the owner name go through Expanded.
            // The statement runs on the master connection.
            var sql =
                "CREATE " +
                $"DATABASE {Expanded(info.PostgresConnInfo.Database)} " +
                $"WITH OWNER = {Expanded(info.PostgresConnInfo.Username)};";
            return ExecuteSqlOnMaster(sql);
        }

        /// <summary>
        /// base.InternalSchemas must stay a comma-separated list of quoted names, because it is
        /// placed inside NOT IN (...).
        /// </summary>
        protected override string InternalSchemas => base.InternalSchemas + ",'crdb_internal'";

        public override Task<(bool Success, TableSizeInformation[] Sizes)> GetApproximateTableSizesAsync(QualifiedName[] tableNames)
        {
            // Below major version 9 no query runs, and the method reports false with an empty
            // array.
            if (!(ParentServer.MajorVersion >= 9))
                return (false, Array.Empty<TableSizeInformation>()).ToTask();

            var sql = "SELECT "
                     + "n.nspname     AS schema_name, "
                     + "c.relname     AS table_name, "
                     + "c.reltuples   AS record_count, "
                     + "pg_catalog.pg_table_size(c.oid) AS data_length "
                     + "FROM pg_class c "
                     + "JOIN pg_namespace n ON n.oid = c.relnamespace "
                     + $"WHERE n.nspname NOT IN ({InternalSchemas}) "
                     + PartitionFilterSql("c") +
                       $" AND c.relkind = 'r' " +
                       $"AND ({GetTableFilterSql(tableNames, "n.nspname", "c.relname")});";

            var list = new List<TableSizeInformation>();
            ProcessRecordsSafe(sql, a =>
            {
                var schema = a["schema_name"].ToString();
                var name = a["table_name"].ToString();
                var rows = a["record_count"].ToNullableLong();
                var bytes = a["data_length"].ToNullableLong();
                var qn = QualifiedName.ParsedCaseSensitivity(new QualifiedName(schema, name), NameComparisonMode);
                list.Add(new TableSizeInformation { Name = qn, RecordCount = rows, Bytes = bytes });
            });

            // Returns true even when no rows matched.
            return (true, list.ToArray()).ToTask();
        }

        public override IDatabaseList GetDatabase(ConnInfo connInfo) => new CockroachDatabase(connInfo);

        /// <summary>
        /// Always MultiRowValues, whatever column types are passed.
        /// </summary>
        public override LoadMode OptimalLoadMode(IEnumerable<ColumnDataType> dataTypes) => LoadMode.MultiRowValues;

        public override void FetchTableColumns(QualifiedName tableNameFilter = null)
        {
            // Example: MajorVersion 11 resolves the description through the qualified
            // catalog.schema.table name. It also takes the first branch below and reads
            // is_generated. Version 9 uses the bare table name and the constant 'NEVER'.
            var descriptionSql = (ParentServer.MajorVersion >= 10) ? $"obj_description(to_regclass(quote_ident(table_catalog) || '.' || quote_ident(table_schema) || '.' || quote_ident(table_name)))"
                                                                    : "obj_description(to_regclass(quote_ident(table_name)))";
            var generatedSql = (ParentServer.MajorVersion >= 12) ? "is_generated"
                                                                  : "'NEVER' AS is_generated";
            var sql = "SELECT table_name, "
                    + "table_schema, "
                    + generatedSql + ", "
                    + descriptionSql + ","
                    + "column_name, "
                    + "data_type, "
                    + "character_maximum_length, "
                    + "numeric_scale, "
                    + "numeric_precision, "
                    + "is_nullable, "
                    + "column_default, "
                    + "ordinal_position "
                    + "FROM information_schema.columns "
                    + "JOIN pg_namespace n ON n.nspname = table_schema "
                    + "JOIN pg_class c ON c.relnamespace = n.oid AND c.relname = table_name "
                    + $"WHERE table_catalog=current_database() AND table_schema NOT IN ({InternalSchemas}) "
                    + $"AND table_name NOT IN (SELECT inhrelid::regclass::text FROM pg_catalog.pg_inherits) {PartitionFilterSql("c")} "
                    + $"AND c.relkind = 'r' AND ({TableFilter(tableNameFilter, "table_schema", "table_name")}) "
                    + "ORDER BY table_schema, table_name, ordinal_position;";

            PostgresTable table = null;
            ProcessRecordsSafe(sql, a =>
            {
                var schemaName = a["table_schema"].ToString();
                var name = a["table_name"].ToString();
                var key = new QualifiedName(schemaName, name);
                // table is passed by ref so SetTableForFetch can replace it between rows. A false
                // result skips the row.
                if (!SetTableForFetch(key, ref table, "convert postgres table")) return;
                // The cast requires AddColumn on this table to return a PostgresColumn.
                var column = (PostgresColumn)table.AddColumn(Util.Helper.AsString(a["column_name"]));
                column.Ordinal = ToInt32(a["ordinal_position"]);
                DefineColumn(a, table, column);
            });
        }

        protected override string PartitionFilterSql(string tableAlias = null)
        {

            // Returns null when partitions are unsupported. C# concatenation treats null as empty,
            // so callers can append the result without checking.
            if (!SupportsPartitions) return null;
            return $" AND {tableAlias}.relkind != 'p'" +
                      $" AND {tableAlias}.relispartition IS FALSE";
        }
    }
}
