/*
 * Reads schema metadata from a QuickBooks data source over ODBC using the driver's schema
 * collections. Tables supplies the table list, Columns supplies each table's columns and types,
 * and Indexes supplies its indexes, with primary-key columns taken from an sp_pkeys call. Columns
 * and indexes are fetched one table at a time, and each fetch replaces that table's earlier
 * columns or indexes. Row values are read through small helpers that pick one of two field names
 * and turn DBNull into 0 or an empty string. Column and index failures are logged and swallowed,
 * while table fetch failures are logged and rethrown.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Odbc;
using System.Linq;
using Meta;
using Meta.Interfaces;
using Meta.Model;
using MetaAdapter.Dbs.Odbc;
using Util;
using Util.Extensions;

namespace MetaAdapter.Dbs.QuickBooks
{
    public class QuickBooksDatabase : OdbcDatabase
    {
        public QuickBooksDatabase(Server parentServer, string name) : base(parentServer, name)
        {
            
        }
        /// <summary>
        /// Builds its own QuickBooksServer from the connection info and keeps that info on the
        /// database.
        /// </summary>
        public QuickBooksDatabase(ConnInfo info) : this(new QuickBooksServer(info), info.Database)
        {
            Info = info;
        }
        
        /// <summary>
        /// Registers the QuickBooks factories in the shared creator tables keyed by EngineType. It
        /// must run before anything is created for EngineType.QuickBooks.
        /// </summary>
        public static void Creator()
        {
            IDatabase.creators[EngineType.QuickBooks] = (info) => new QuickBooksDatabase(info);
            TableColumn.Creator[EngineType.QuickBooks] = (engine, name) => new QuickBooksColumn(name, engine);
        }

        public override void FetchTables(bool includeViews)
        {
            try
            {
                // Starts from an empty table list so a repeated fetch does not add duplicates.
                ClearTables();

                DataTable dataTable = NativeConnection.GetSchema("Tables");
                // Field names are collected once so each row can check which optional columns the
                // driver returned.
                var dataTableFields = dataTable.Columns.Cast<DataColumn>().Select(a => a.ColumnName).ToList();

                foreach (DataRow dr in dataTable.Rows)
                {
                    // When TABLE_TYPE is present, only rows typed SYSTEM TABLE are kept; when it
                    // is absent, every row passes this check.
                    if (dataTableFields.Contains("TABLE_TYPE") && dr["TABLE_TYPE"].ToString() != "SYSTEM TABLE") { continue; }
                    if (dr["TABLE_NAME"].ToString() == "SYSTEM") { continue; }//odbcdiag fails on this table

                    // The table name is qualified by TABLE_SCHEM, else by TABLE_SCHEMA, else it is
                    // left without a parent.
                    if (dataTableFields.Contains("TABLE_SCHEM"))
                        AddTable( new QualifiedName(dr["TABLE_SCHEM"].ToString(), dr["TABLE_NAME"].ToString()));
                    else if (dataTableFields.Contains("TABLE_SCHEMA"))
                        AddTable(new QualifiedName(dr["TABLE_SCHEMA"].ToString(), dr["TABLE_NAME"].ToString()));
                    else
                        AddTable(new QualifiedName(dr["TABLE_NAME"].ToString(), false));
                    
                } 
            }
            catch (Exception ex)
            {
                Util.Helper.DebugLog("Unable to fetch any indexes from database", ex);
                // Rethrown after logging, so callers see the failure.
                throw;
            }
        }

        public override void FetchSingleTableColumns(Table table, bool includeViews)
        {
            try
            {
                // Restrictions follow catalog, schema, table, column order; the schema is null
                // when the table name has no parent.
                var restrictions = new string[] { null, table.Name.HasParent() ? table.Name.Parent : null, table.Name.Name, null };

                DataTable dataTable = NativeConnection.GetSchema("Columns", restrictions);
                List<string> fieldNames = new List<string>();
                foreach (DataColumn c in dataTable.Columns)
                {
                    fieldNames.Add(c.ColumnName);
                }
                NameMode nameMode;
                // Whether COLUMN_SIZE is present decides which of each pair of field names the
                // helpers read.
                nameMode.UseAlternateNames = fieldNames.Contains("COLUMN_SIZE");

                // Columns are cleared only after the schema query succeeds, so a failed query
                // leaves the earlier columns in place.
                table.ClearColumns();
                RowCursor row;
                foreach (DataRow dr in dataTable.Rows)
                {
                    row.CurrentRow = dr;
                    TableColumn c = table.AddColumn(GetValueString("COLUMN_NAME", null, ref nameMode, ref row));
                    // NULLABLE is read directly by name in both naming modes.
                    c.NotNull = !Convert.ToBoolean(dr["NULLABLE"]);

                    int dataPrecision = GetValueInteger("COLUMN_SIZE", "PRECISION", ref nameMode, ref row);
                    int dataLength = GetValueInteger("BUFFER_LENGTH", "LENGTH", ref nameMode, ref row);
                    ColumnDataType t = c.DataType;

                    string typeName = GetValueString("TYPE_NAME", null, ref nameMode, ref row);
                    int typeValue = GetValueInteger("DATA_TYPE", null, ref nameMode, ref row);

                    t.Precision = dataPrecision <= 32767 ? dataPrecision : dataLength;//datatypes like text have precision of 2147483647 -> trim to dataLength
                    t.Scale = GetValueInteger("DECIMAL_DIGITS", "SCALE", ref nameMode, ref row);
                    // A scale of exactly 10 is replaced by the buffer length; for example, scale
                    // 10 with length 16 gives 16.
                    if (t.Scale == 10)
                    {
                        t.Scale = dataLength;
                    }

                    // The ODBC DATA_TYPE code decides the column type, and codes not listed fall
                    // back to parsing TYPE_NAME. Codes 12 and -9 with precision 0 become TEXT and
                    // NTEXT instead of VARCHAR and NVARCHAR.
                    switch (typeValue)
                    {
                        case -154: t.ColumnType = ColumnType.TIME; break; //sql_ss_time2 returns this value
                        case -152: t.ColumnType = ColumnType.XML; break;
                        case -151: t.ColumnType = ColumnType.HIERARCHYID; break;
                        case -11: t.ColumnType = ColumnType.GUID; break;
                        case -10: t.ColumnType = ColumnType.NTEXT; break;
                        case -9:
                            t.ColumnType = ColumnType.NVARCHAR;
                            if (t.Precision == 0)
                            {
                                t.ColumnType = ColumnType.NTEXT;
                            }
                            break;
                        case -8: t.ColumnType = ColumnType.NCHAR; break;
                        case -7: t.ColumnType = ColumnType.BIT; break;
                        case -6: t.ColumnType = ColumnType.I1; break;
                        case -5: t.ColumnType = ColumnType.I8; break;
                        case -3: t.ColumnType = ColumnType.VARBINARY; break;
                        case -2: t.ColumnType = ColumnType.BINARY; break;
                        case 1: t.ColumnType = ColumnType.CHAR; break;
                        case 12:
                            t.ColumnType = ColumnType.VARCHAR;
                            if (t.Precision == 0)
                            {
                                t.ColumnType = ColumnType.TEXT;
                            }
                            break;
                        case 2:
                        case 3: t.ColumnType = ColumnType.DECIMAL; break;
                        case 4: t.ColumnType = ColumnType.I4; break;
                        case 5: t.ColumnType = ColumnType.I2; break;
                        case 6:
                        case 7: t.ColumnType = ColumnType.FLOAT; break;
                        case 8: t.ColumnType = ColumnType.DOUBLE; break;
                        case 9:
                        case 91: t.ColumnType = ColumnType.DATETIME; break;
                        case 10: t.ColumnType = ColumnType.TIME; break;
                        case 11: t.ColumnType = ColumnType.TIMESTAMP; break;
                        case 93: t.ColumnType = ColumnType.DATETIME; break;

                        default:
                            c.ParseTypeName(typeName);
                            break;
                    }
                    // A TYPE_NAME ending in IDENTITY marks the column as auto-incrementing, for
                    // example "int IDENTITY"; an empty type name gives false.
                    c.Incrementing = typeName.EndsWith("IDENTITY");
                }
            }
            catch (Exception ex)
            {
                // Errors are logged and swallowed, so the table keeps whatever columns were added
                // before the failure.
                Util.Helper.DebugLog($"Unable to fetch any columns from the database for the table {table.Name}", ex);
            }
        }
                
        public override void FetchSingleTableIndexes(Table table)
        {
            // Indexes are cleared before anything else, so any early return leaves the table with
            // none.
            table.ClearIndexes();
            try
            {
                DataTable dataTableIndexes;
                try
                {
                    // If the driver rejects the Indexes schema request, the table is left with no
                    // indexes.
                    dataTableIndexes = NativeConnection.GetSchema("Indexes", new[] { null, table.Name.Parent, table.Name.Name });
                }
                catch
                {
                    //QODBC doesn't do GetSchema('indexes') anymore
                    return;
                }

                // Primary-key columns of the table, matched by column name below; only the name in
                // each entry is used.
                var pkInfo = GetPkInfo(table.Name.Name);

                foreach (DataRow dr in dataTableIndexes.Rows)
                {
                    string indexName = dr["INDEX_NAME"].ToString();
                    Meta.Model.Index index;
                    if (dataTableIndexes.Columns.Contains("NON_UNIQUE"))
                    {
                        // The first row of an index creates it, unique or not; its later rows
                        // find the index of that name already added.
                        index = table.FindIndex(indexName) ?? table.AddIndex(indexName);
                    }
                    else if (dataTableIndexes.Columns.Contains("UNIQUE_INDEX"))
                    {
                        index = table.FindIndex(indexName) ?? table.AddIndex(indexName);
                    }
                    else
                    {
                        // Thrown inside the try, so the catch below logs it and ends the fetch.
                        throw new ArgumentException("Indexes schema is missing UNIQUE_INDEX or NON_UNIQUE column.");
                    }

                    if (index != null)
                    {
                        // Direction is descending when neither ASC_OR_DESC nor SORT_ORDER exists.
                        // Otherwise any value except D, including an empty one, counts as
                        // ascending.
                        var isAsc = false;
                        if (dataTableIndexes.Columns.Contains("ASC_OR_DESC"))
                        {
                            isAsc = Util.Helper.AsString(dr["ASC_OR_DESC"]) != "D";
                        }
                        else if (dataTableIndexes.Columns.Contains("SORT_ORDER"))
                        {
                            isAsc = Util.Helper.AsString(dr["SORT_ORDER"]) != "D";
                        }

                        var isPrimaryCol = false;

                        string columnName = Util.Helper.AsString(dr["COLUMN_NAME"]);

                        isPrimaryCol = pkInfo.Any(a => a.Item1 == columnName);

                        // Any index that contains a primary-key column is marked Primary; this
                        // method never sets any other type.
                        if (isPrimaryCol)
                        {
                            index.Type = IndexType.Primary;
                        }
                        // A row without a column name removes the whole index from the table,
                        // including columns that earlier rows added.
                        if (string.IsNullOrEmpty(columnName))
                        {
                            table.RemoveIndex(index);
                        }
                        else
                        {
                            index.AddColumn(columnName, isAsc ? Meta.Model.Index.IndexDirection.Ascending : Meta.Model.Index.IndexDirection.Descending);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Util.Helper.DebugLog($"Unable to fetch indexes from table {table.Name}", ex);
            }
        }
        /// <summary>
        /// Runs sp_pkeys for the table and returns (COLUMN_NAME, KEY_SEQ, PK_NAME) for each key
        /// column; the reader is disposed after the last row.
        /// </summary>
        private List<Tuple<string, int, string>> GetPkInfo(string tableName)
        {
            List<Tuple<string, int, string>> result = new List<Tuple<string, int, string>>();
            using (OdbcCommand cmdPkInfo = new OdbcCommand("sp_pkeys " + tableName, NativeConnection))
            using (OdbcDataReader readerPkInfo = cmdPkInfo.ExecuteReader())
            {
                while (readerPkInfo.Read())
                {
                    string columnName = readerPkInfo["COLUMN_NAME"].ToString();
                    int columnNumber = Convert.ToInt32(readerPkInfo["KEY_SEQ"]);
                    string columnPkName = readerPkInfo["PK_NAME"].ToString();
                    result.Add(new Tuple<string, int, string>(columnName,columnNumber,columnPkName));                
                }

                return result;
            }
        }
        
        /// <summary>
        /// Records which field-name set the driver uses; the helpers take it by ref.
        /// </summary>
        struct NameMode
        {
            public bool UseAlternateNames;
        }

        /// <summary>
        /// With UseAlternateNames set, the first name is read; otherwise the second name is read,
        /// or the first when no second is given. For example, ("COLUMN_SIZE", "PRECISION") reads
        /// COLUMN_SIZE when the driver has it and PRECISION when it does not.
        /// </summary>
        private static object GetValue(string colName, string altColName, ref NameMode nameMode, ref RowCursor row) =>
            nameMode.UseAlternateNames
            ? row.CurrentRow[colName]
            : row.CurrentRow[altColName ?? colName];
        /// <summary>
        /// Carries the current row so the helpers can take it by ref alongside NameMode.
        /// </summary>
        struct RowCursor
        {
            public DataRow CurrentRow;
        }

        /// <summary>
        /// DBNull gives 0; any other value goes through Convert.ToInt32, which throws for
        /// non-numeric text.
        /// </summary>
        static int GetValueInteger(string colName, string altColName, ref NameMode nameMode, ref RowCursor row) => Convert.ToInt32(!(GetValue(colName, altColName, ref nameMode, ref row).IsDbNull())
                ? GetValue(colName, altColName, ref nameMode, ref row)
                : 0);
        /// <summary>
        /// DBNull gives an empty string; any other value gives its ToString.
        /// </summary>
        static string GetValueString(string colName, string altColName, ref NameMode nameMode, ref RowCursor row) => GetValue(colName, altColName, ref nameMode, ref row).IsDbNull()
                ? string.Empty
                : GetValue(colName, altColName, ref nameMode, ref row).ToString();
    }
}
