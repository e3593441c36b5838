/*
 * Reads schema metadata from a Progress database over ODBC. Tables come from the base ODBC fetch,
 * minus those whose parent is PUB. Columns come from the driver's Columns schema collection, and
 * primary-key indexes from queries on system tables. Column and index fetches either clear every
 * table and run one unfiltered pass, or clear one table and run a pass limited to that table's
 * name. Each pass resolves result column ordinals once in a header callback, then maps every row
 * onto the table model. Index fetching keeps a static retry level shared by all instances, so a
 * query form that returned false is not sent again. Foreign keys and constraints are not read.
 */
using System;
using System.Collections.Generic;
using System.Data;
using Meta;
using Meta.Interfaces;
using Meta.Model;
using MetaAdapter.Dbs.Odbc;
using Util.Extensions;

namespace MetaAdapter.Dbs.Progress
{
    public class ProgressDatabase : OdbcDatabase
    {
        public ProgressDatabase(Server parentServer, string name) : base(parentServer, name)
        {
        }
        /// <summary>
        /// Builds its own ProgressServer from the connection info and keeps that info on the
        /// database.
        /// </summary>
        public ProgressDatabase(ConnInfo info) : this(new ProgressServer(info), info.Database)
        {
            Info = info;
        }

        /// <summary>
        /// Chooses the index query form: 1 sends the SYSTEM.SYSINDEX query, 0 sends the
        /// SYSTABLES/SYSINDEXES join, and below 0 index fetching is skipped. Because the field is
        /// static, once it is lowered it stays lowered for every ProgressDatabase in the process.
        /// </summary>
        private static int pkInfoRetryLevel = 1;
        
        /// <summary>
        /// Registers the Progress factories in the shared creator tables keyed by EngineType. It
        /// must run before databases or columns are created for EngineType.Progress.
        /// </summary>
        public static void Creator()
        {
            IDatabase.creators[EngineType.Progress] = (info) => new ProgressDatabase(info);
            TableColumn.Creator[EngineType.Progress] = (engine, name) => new ProgressColumn(name, engine);
        }

        public override bool CanReadAllMetadataAtOnce => true;
        public override bool SupportsNullablePrimaryKey => true;
        public override bool SupportsForeignKeys => false;

        /// <summary>
        /// Builds a WHERE fragment. For example, PkIndexCondition("TABLE_OWNER") gives "TABLE_OWNER
        /// IS NOT NULL AND INDEX_NAME LIKE '%pk'", which matches index names ending in pk.
        /// </summary>
        private static string PkIndexCondition(string column) => $"{column} IS NOT NULL AND INDEX_NAME LIKE '%pk'";

        public override Table NewTable(QualifiedName name) => new ProgressTable(name, this);

        public override void FetchTables(bool includeViews)
        {
            base.FetchTables(includeViews);
            foreach (var table in Tables)
            {
                // Tables whose parent is PUB are removed from the metadata; FetchColumns skips
                // rows from the same schema.
                if(table.Name.HasParent() && table.Name.ParentIs("PUB"))
                    Metadata.RemoveTable(table.Name);
            }
        }

        public override void FetchAllTableColumnsAtOnce()
        {
            // Clearing every table first lets the single unfiltered pass refill columns without
            // duplicates.
            Tables.ForEach(a => a.ClearColumns());
            FetchColumns();
        }

        public override void FetchSingleTableColumns(Table table, bool includeViews)
        {
            table.ClearColumns();
            FetchColumns(table.Name);
        }
            
        public void FetchColumns(QualifiedName tableNameFilter = null)
        {
            // GetSchema restrictions are ordered catalog, schema, table, column. An empty array
            // asks for all columns, and a filter with no parent leaves the schema unrestricted.
            string[] restrictions = tableNameFilter == null ? Array.Empty<string>() : new string[] { null, tableNameFilter.HasParent() ? tableNameFilter.Parent : null, tableNameFilter.Name, null };
            // These ordinals are set by the header callback below before any row callback reads
            // them.
            int schemaNameIndex = -1, tableNameIndex = -1, colNameIndex = -1, typeNameIndex = -1;
            int allowDbNullIndex = -1, dataPrecisionIndex = -1, dataLengthIndex = -1, dataScaleIndex = -1;
            bool hasExtendedColumns = false;
            // Shared across rows so SetTableForFetch can keep the current table while consecutive
            // rows belong to it.
            Table table = null;
            ProcessRecordsSafe(() => NativeConnection.GetSchema("Columns", restrictions), r =>
            {                
                string schemaName = r[schemaNameIndex].ToString();
                string tableName = r[tableNameIndex].ToString();
                string colName = r[colNameIndex].ToString();
                string typeName = r[typeNameIndex].ToString();
                bool allowDbNull = r[allowDbNullIndex].ToBoolean();
                int? dataPrecision = r[dataPrecisionIndex].ToNullableInteger();
                int? dataLength = r[dataLengthIndex].ToNullableInteger();
                int? dataScale = r[dataScaleIndex].ToNullableInteger();

                // Rows from the PUB schema are ignored, matching the tables removed in
                // FetchTables.
                if (schemaName == "PUB")
                {
                    return;
                }

                QualifiedName tn = new QualifiedName(schemaName, tableName);
                // Rows for tables not already in the metadata are skipped; the message template
                // receives the table name.
                if (!SetTableForFetch(tn, ref table, "GetColumns: Unable to fetch the columns for non-existant table '{0}'"))
                {
                    return;
                }

                TableColumn col = table.AddColumn(colName);
                col.NotNull = !allowDbNull;
                var colType = col.DataType;

                col.ParseTypeName(typeName);

                // Precision is taken from the precision column unless that is null or above 32767,
                // in which case the length is used. For example, precision 2147483647 with length
                // 8000 gives 8000. If both are null, Precision keeps whatever ParseTypeName set.
                if (dataPrecision != null && dataPrecision <= 32767)
                {
                    colType.Precision = dataPrecision.Value;
                }
                else if (dataLength != null)
                {
                    colType.Precision = dataLength.Value;
                }

                if (dataScale != null)
                {
                    colType.Scale = dataScale.Value;
                    // A reported scale of exactly 10 is replaced by the length, or by -1 when no
                    // length is given.
                    if (colType.Scale == 10)
                    {
                        colType.Scale = dataLength != null ? dataLength.Value : -1;
                    }
                }
            }, r =>
            {
                schemaNameIndex = r.GetOrdinal("TABLE_SCHEM");
                tableNameIndex = r.GetOrdinal("TABLE_NAME");
                colNameIndex = r.GetOrdinal("COLUMN_NAME");
                typeNameIndex = r.GetOrdinal("TYPE_NAME");
                allowDbNullIndex = r.GetOrdinal("NULLABLE");
                // Drivers report either COLUMN_SIZE, BUFFER_LENGTH and DECIMAL_DIGITS, or
                // PRECISION, LENGTH and SCALE. Whether COLUMN_SIZE is present decides which set is
                // read.
                hasExtendedColumns = r.ColumnExists("COLUMN_SIZE");
                if (hasExtendedColumns)
                {
                    dataPrecisionIndex = r.GetOrdinal("COLUMN_SIZE");
                    dataLengthIndex = r.GetOrdinal("BUFFER_LENGTH");
                    dataScaleIndex = r.GetOrdinal("DECIMAL_DIGITS");
                }
                else
                {
                    dataPrecisionIndex = r.GetOrdinal("PRECISION");
                    dataLengthIndex = r.GetOrdinal("LENGTH");
                    dataScaleIndex = r.GetOrdinal("SCALE");
                }
            });
        }
        
        public override void FetchAllIndexesAtOnce()
        {
            Tables.ForEach(a => a.ClearIndexes());
            FetchIndexes();
        }

        public override void FetchSingleTableIndexes(Table table)
        {
            table.ClearIndexes();
            FetchIndexes(table.Name);
        }

        private void FetchIndexes(QualifiedName tableNameFilter = null)
        {
            // A negative level means both query forms have already returned false, so no index
            // query is sent.
            if(pkInfoRetryLevel < 0)
            {
                return;
            }

            // TableFilter builds the condition that restricts TABLE_OWNER and TABLE_NAME to the
            // requested table.
            var filter = TableFilter(tableNameFilter, "TABLE_OWNER", "TABLE_NAME");

            string query;
            if(pkInfoRetryLevel == 0)
            {
                // Level 0 form: joins SYSTABLES to SYSINDEXES. ORDER BY INDEX_NAME,
                // ORDINAL_POSITION keeps each index's rows together and in key order.
                query = $"SELECT I.TABLE_QUALIFIER, I.TABLE_OWNER, I.TABLE_NAME, I.COLUMN_NAME, I.INDEX_NAME, I.ORDINAL_POSITION" +
                        $" FROM SYSTABLES AS T LEFT JOIN SYSINDEXES AS I ON T.TABLE_NAME=I.TABLE_NAME WHERE {PkIndexCondition("TABLE_OWNER")} AND {filter} ORDER BY INDEX_NAME, ORDINAL_POSITION";
            } else
            {
                // Level 1 form, sent first: reads SYSTEM.SYSINDEX with the same primary-key
                // condition and ordering.
                query = $"SELECT SCHEMANAME, OWNER, TBL, FIELD_NAME, indexname, IFIELD" +
                        $" FROM SYSTEM.SYSINDEX WHERE {PkIndexCondition("TABLE_OWNER")} AND {filter} ORDER BY INDEX_NAME, ORDINAL_POSITION";
            }

            int parentCol = -1, schemaCol = -1, nameCol = -1, typeCol = -1, indexNameCol = -1, colCol = -1, colOrdinalCol = -1, uniqueCol = -1;
            Table table = null;
            // Holds the index being built. Rows that do not start an index append their column to
            // it, which depends on the query's ordering.
            Meta.Model.Index index = null;

            if (!ProcessRecordsSafe(query, r => { 
                // Only rows whose TABLE_QUALIFIER equals PUB are processed.
                if(r[parentCol].ToString().EqualsSimple("PUB"))
                {
                    int typeVal = r[typeCol].ToInteger();
                    
                    // A TYPE of 1 starts a new index on the row's table. Every processed row,
                    // whether it starts an index or not, then adds its column to the current
                    // index.
                    if(typeVal == 1)
                    {
                        var tableParent = r[schemaCol].ToString();
                        var tableSchema = r[nameCol].ToString();
                        var indexName = r[indexNameCol].ToString();

                        var tn = new QualifiedName(tableParent, tableSchema);
                        if (!SetTableForFetch(tn, ref table, "GetIndexes: Unable to fetch indexes for table '{0}' that was not pre-fetched."))
                        {
                            index = null;
                            return;
                        }

                        index = table.AddIndex(indexName);

                        // At level 0 every index found is Primary. At level 1 an index is Primary
                        // when the row's ordinal is 1, otherwise Unique when the uniqueness value
                        // is U, otherwise Standard.
                        var isPrimary = true;
                        var isUnique = false;
                        if (pkInfoRetryLevel > 0)
                        {
                            isPrimary = r[colOrdinalCol].ToInteger() == 1;
                            var uniqueness = r[uniqueCol].ToNullableString();
                            isUnique = uniqueness != null && uniqueness.EqualsSimple("U");
                        }

                        if (isPrimary)
                        {
                            index.Type = IndexType.Primary;
                        }
                        else if (isUnique)
                        {
                            index.Type = IndexType.Unique;
                        }
                        else
                        {
                            index.Type = IndexType.Standard;
                        }
                    }
                    var colName = r[colCol].ToString();

                    index?.AddColumn(colName);
                }
            }, r => { 
                parentCol = r.GetOrdinal("TABLE_QUALIFIER"); 
                schemaCol = r.GetOrdinal("TABLE_OWNER"); 
                nameCol = r.GetOrdinal("TABLE_NAME"); 
                typeCol = r.GetOrdinal("TYPE"); 
                indexNameCol = r.GetOrdinal("INDEX_NAME"); 
                colCol = r.GetOrdinal("COLUMN_NAME"); 
                // The ordinal and uniqueness columns are only used at level 1, so they are only
                // resolved then.
                if (pkInfoRetryLevel > 0)
                {
                    colOrdinalCol = r.GetOrdinal("ORDINAL_POSITION"); 
                    uniqueCol = r.GetOrdinal("TYPE"); 
                }
            }))
            {
                // When ProcessRecordsSafe returns false, the level drops by one and the fetch
                // repeats. From 1 it retries with the join query at 0; a second false sets the
                // level to -1, and the recursive call returns at once.
                pkInfoRetryLevel--;
                FetchIndexes(tableNameFilter);
            }
        }

        public override void FetchAllConstraintsAtOnce()
        {
            //not supported
        }

        public override void FetchSingleTableConstraints(Table table)
        {
            //not supported
        }

        public override EngineType UnderlyingEngineType => EngineType.Progress;

        /// <summary>
        /// Opens a reader over the rows of a specific table
        /// </summary>
        /// <param name="tableName">The name of the table to read</param>
        /// <param name="selectedColumnNames">The alias names of the columns to return.</param>
        /// <param name="selectedColumnExpressions">The expressions of the columns to return, in the same order as the aliases.Example: (Tbl2.Col1+Tbl2.Col2) instead of NewColumnName.</param>
        /// <param name="whereClause">The where clause to append to the query.
        /// Null will return all values.</param>
        public override IDataReader GetTableReader(QualifiedName tableName, IEnumerable<string> selectedColumnNames, IEnumerable<string> selectedColumnExpressions, string whereClause, int timeout = 30)
        {
            // An ODBC reader that comes back already closed raises an exception naming the
            // expected assembly. Other readers, including non-ODBC ones, are returned unchanged.
            var reader = base.GetTableReader(tableName, selectedColumnNames, selectedColumnExpressions, whereClause, timeout);
            var odbcReader = reader as System.Data.Odbc.OdbcDataReader;
            if(odbcReader?.IsClosed == true)
            {
                throw new Exception("Wrong proviber, your applicatin must reference MetaAdapter.Progress.NET.Odbc.dll rather than MetaAdapter.Progress.NET.Remote.dll");
            }
            return reader;
        }
    }
}
