/*
 * Reads a database's catalog through the OLE DB schema rowsets of the server's connection, and
 * fills the model's tables, columns, indexes, primary keys and foreign keys. Every fetch follows
 * one pattern built on ProcessRecordsSafe. A factory lambda pulls a schema rowset and returns a
 * sorted copy. A reader lambda records the ordinal of each column it needs. A record lambda turns
 * each row into model objects. Rows are sorted so that one table's or one key's rows arrive
 * together, and the record lambdas keep the current table and key in captured locals between rows.
 * Column types become type names on the way in and OleDbType values for command parameters on the
 * way out.
 */
using System.Data;
using System.Data.Common;
using System.Data.OleDb;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Runtime.Versioning;
using Meta;
using Meta.Extensions;
using Meta.Model;
using Util;
using Util.Extensions;
using Util.MethodBoundary;
using QualifiedName = Meta.QualifiedName;
using Index = Meta.Model.Index;
using Constraint = Meta.Model.Constraint;

namespace MetaAdapter.Dbs.OleDb;

/// <summary>
/// Limited to Windows because System.Data.OleDb only runs there.
/// </summary>
[SupportedOSPlatform("Windows")]
public abstract class OleDbDatabase(Server parentServer, string name) : Database(parentServer, name)
{
    private string? connectionString;

    public override bool CanReadAllMetadataAtOnce => true;

    protected string? ConnectionString
    {
        get => connectionString;
        set => connectionString = value;
    }

    /// <summary>
    /// Obtains the underlying connection object cast to <see cref="OleDbConnection"/>.
    /// </summary>
    public OleDbConnection NativeConnection => (OleDbConnection)ParentServer.Connection.DbConnection;

    /// <summary>
    /// Selects the database by its name on the shared server connection, then opens it. Every fetch
    /// below queries NativeConnection, so this must run first.
    /// </summary>
    public override void Connect()
    {
        ParentServer.Connection.UseDatabase(Name.Name);
        // Opening happens after UseDatabase, so the connection is opened against the chosen
        // database.
        NativeConnection.Open();
    }

    [ExceptionHandling]
    public void InitializeConnection()
    {
        // OleDbConnection.ServerVersion throws while the connection is closed, so call this only
        // after Connect has opened it.
        ParentServer.Version = NativeConnection.ServerVersion;
    }

    public override void FetchTables(bool includeViews)
    {
        // Existing tables are dropped first, so a repeated call rebuilds the list rather than
        // adding to it.
        ClearTables();
        // These column positions start at -1 and are set by the reader lambda from GetOrdinal. The
        // record lambda depends on them already holding real positions.
        int tableNameIndex = -1,
            tableSchemaIndex = -1,
            tableTypeIndex = -1;
        const string type1 = "SYSTEM TABLE";
        const string type2 = "TABLE";

        ProcessRecordsSafe(
            () =>
            {
                // An empty restriction array asks the provider for every table of every type.
                // Filtering by type happens per row below.
                var tableInfo = NativeConnection.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, []);
                // The DataView sort takes effect only through ToTable, which returns a new table
                // with the rows in that order. The rowset itself is not reordered.
                tableInfo.DefaultView.Sort = "TABLE_TYPE,TABLE_SCHEMA";
                return tableInfo.DefaultView.ToTable();
            },
            record =>
            {
                var tableType = record[tableTypeIndex].ToString();
                var tableType1 = tableType == type1;
                var tableType2 = tableType == type2;
                // A row passes when its type is exactly SYSTEM TABLE or TABLE, or when it is
                // VIEW and includeViews is true. Every other type returns early without
                // adding anything.
                if (!tableType1 && !tableType2 && (!includeViews || tableType != "VIEW"))
                {
                    return;
                }

                // The schema may be null and is kept as null. The table name is always converted
                // with ToString.
                var tableSchema = record[tableSchemaIndex].ToNullableString();
                var tableName = record[tableNameIndex].ToString();
                AddTable(new QualifiedName(tableSchema, tableName));
            },
            reader =>
            {
                tableNameIndex = reader.GetOrdinal("TABLE_NAME");
                tableSchemaIndex = reader.GetOrdinal("TABLE_SCHEMA");
                tableTypeIndex = reader.GetOrdinal("TABLE_TYPE");
            });
    }

    public override void FetchAllTableColumnsAtOnce()
    {
        // All tables' columns are cleared before one unfiltered pass. This is because that pass
        // adds columns to whatever table each row names.
        Tables.ForEach(t => t.ClearColumns());
        FetchColumns();
    }

    public override void FetchSingleTableColumns(Table table, bool includeViews)
    {
        // Only this table is cleared, and the fetch is limited to its name.
        table.ClearColumns();
        FetchColumns(table.Name);
    }

    /// <summary>
    /// https://learn.microsoft.com/en-us/previous-versions/windows/desktop/ated/dbschemacolumns-rowset
    /// </summary>
    protected virtual void FetchColumns(QualifiedName? tableNameFilter = null)
    {
        // All eleven positions are filled by the reader lambda. ordinalPositionIndex is set but
        // only the sort uses ORDINAL_POSITION.
        int columnNameIndex = -1,
            tableSchemaIndex = -1,
            tableNameIndex = -1,
            ordinalPositionIndex = -1,
            isNullableIndex = -1,
            dataTypeIndex = -1,
            characterMaximumLengthIndex = -1,
            numericPrecisionIndex = -1,
            numericScaleIndex = -1,
            columnHasDefaultIndex = -1,
            columnDefaultIndex = -1;

        // Holds the table that the previous row resolved. SetTableForFetch gets it by ref, so one
        // lookup can carry over to the rows that follow.
        Table? table = null;
        if (!ProcessRecordsSafe(
                () =>
                {
                    // The columns rowset restricts by catalog, schema, table and column. This
                    // passes null catalog and column, the filter's parent as schema only when it
                    // has one, and the filter's name as table. With no filter the array is empty
                    // and every column is returned.
                    object?[] restrictions = tableNameFilter is null
                        ? []
                        : new object?[] { null, tableNameFilter.HasParent() ? tableNameFilter.Parent : null, tableNameFilter.Name, null };
                    var columnInfo = NativeConnection.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, restrictions);

                    // Sorting by table name, schema and ordinal position brings each table's
                    // columns together and in their defined order.
                    columnInfo.DefaultView.Sort = "TABLE_NAME,TABLE_SCHEMA,ORDINAL_POSITION";
                    return columnInfo.DefaultView.ToTable();
                },
                record =>
                {
                    var columnName = record[columnNameIndex].ToString();
                    // IS_NULLABLE becomes NotNull below by negation. For example, a nullable
                    // column gives NotNull false.
                    var isNullable = record[isNullableIndex].ToBoolean();
                    var dataTypeIndicator = record[dataTypeIndex].ToNullableInteger();
                    var characterMaximumLength = record[characterMaximumLengthIndex].ToNullableInteger();
                    var numericPrecision = record[numericPrecisionIndex].ToNullableInteger();
                    var numericScale = record[numericScaleIndex].ToNullableInteger();
                    // Comparing with true makes a null COLUMN_HASDEFAULT count as no default.
                    var columnHasDefault = record[columnHasDefaultIndex].ToNullableBoolean() == true;
                    var columnDefault = record[columnDefaultIndex].ToNullableString();

                    var tableSchema = record[tableSchemaIndex].ToNullableString();
                    var tableName = record[tableNameIndex].ToString();

                    // When the row's table cannot be resolved, the whole row is skipped and no
                    // column is added.
                    if (!SetTableForFetch(new QualifiedName(tableSchema, tableName), ref table, nameof(FetchColumns)))
                    {
                        return;
                    }

                    var found = table.AddColumn(columnName);
                    found.NotNull = !isNullable;
                    var dataType = found.DataType;
                    // The numeric DATA_TYPE code becomes a name. The OLEDB type definition for
                    // that name supplies ColumnType, and ParseTypeName is then given the same
                    // name.
                    var typeName = ConvertTypeIndicatorToName(dataTypeIndicator);
                    dataType.ColumnType = new ColumnDataType(EngineType.OLEDB).FindDefinition(typeName).ColumnType;
                    found.ParseTypeName(typeName);

                    // A character length from 0 to 32767 becomes the precision. Otherwise
                    // NUMERIC_PRECISION is used, and failing both, -1. For example, a text column
                    // of length 50 gets 50. A decimal with no character length and precision 10
                    // gets 10. A text column reporting length 65535 and no numeric precision gets
                    // -1.
                    dataType.Precision = characterMaximumLength is >= 0 and <= 32767 ? characterMaximumLength.Value : numericPrecision ?? -1;
                    // A missing NUMERIC_SCALE is stored as -1, the same marker used for precision.
                    dataType.Scale = numericScale ?? -1;
                    // A precision of 0 or below means neither a usable length nor a numeric
                    // precision was found. Text then collapses to TEXT and binary to BLOB, and
                    // every other type keeps its ColumnType.
                    if (dataType.Precision <= 0)
                    {
                        /*
                         * this is a non numeric value
                         */
                        if (dataType.ColumnType.IsText())
                        {
                            /*
                             * we got a string
                             */
                            dataType.ColumnType = ColumnType.TEXT;
                        }
                        else if (dataType.ColumnType.IsBinaryOrBlob())
                        {
                            /*
                             * we got binary type
                             */
                            dataType.ColumnType = ColumnType.BLOB;
                        }
                    }

                    if (columnHasDefault)
                    {
                        // The raw default text is interpreted against the ColumnType after the
                        // text and blob adjustment above.
                        found.Default = Engine.ParseDefaultValue(columnDefault, dataType.ColumnType);
                    }

                    // A hook for derived adapters, called once per added column after type,
                    // nullability and default are set.
                    AdditionalColumnProcessing(found);
                },
                reader =>
                {
                    columnNameIndex = reader.GetOrdinal("COLUMN_NAME");
                    tableSchemaIndex = reader.GetOrdinal("TABLE_SCHEMA");
                    tableNameIndex = reader.GetOrdinal("TABLE_NAME");
                    ordinalPositionIndex = reader.GetOrdinal("ORDINAL_POSITION");
                    isNullableIndex = reader.GetOrdinal("IS_NULLABLE");
                    dataTypeIndex = reader.GetOrdinal("DATA_TYPE");
                    characterMaximumLengthIndex = reader.GetOrdinal("CHARACTER_MAXIMUM_LENGTH");
                    numericPrecisionIndex = reader.GetOrdinal("NUMERIC_PRECISION");
                    numericScaleIndex = reader.GetOrdinal("NUMERIC_SCALE");
                    columnHasDefaultIndex = reader.GetOrdinal("COLUMN_HASDEFAULT");
                    columnDefaultIndex = reader.GetOrdinal("COLUMN_DEFAULT");
                }))
        {
            // ProcessRecordsSafe returned true here. With a filter the method stops. Without one
            // it goes on to read columns table by table.
            if (tableNameFilter is not null)
            {
                return;
            }

            foreach (var singleTable in Tables)
            {
                // Each call passes a table name, so the nested calls reach the return above and
                // the recursion goes only one level deep.
                FetchColumns(singleTable.Name);
            }
        }
    }

    /// <summary>
    /// Empty here. Overrides can change each column after the common processing in FetchColumns.
    /// </summary>
    protected virtual void AdditionalColumnProcessing(TableColumn column)
    {
    }

    /// <summary>
    /// Maps the DATA_TYPE code of the columns rowset to the type name that FindDefinition looks up.
    /// Several codes share a name; for example, 2 and 18 both give SMALLINT, and 129 and 130 both
    /// give CHAR. A null code matches no constant and, like any unlisted code, gives UNKNOWN.
    /// </summary>
    public static string ConvertTypeIndicatorToName(int? dataType)
    {
        return dataType switch
        {
            0 => "EMPTY",
            1 => "NULL",

            2 => "SMALLINT",
            3 => "INT",
            17 => "TINYINT",
            18 => "SMALLINT",
            19 => "INT",

            4 => "REAL",
            5 => "FLOAT",
            6 => "CURRENCY",
            7 => "DATETIME",
            8 => "CHAR",
            20 => "BIGINT",
            21 => "BIGINT",
            64 => "DBTIME",

            11 => "BIT",
            12 => "VARIANT",
            13 => "IUNKNOWN",
            14 => "DECIMAL",
            16 => "TINYINT",
            128 => "BINARY",
            129 => "CHAR",
            130 => "CHAR",
            131 => "NUMERIC",
            133 => "DBDATE",
            134 => "DBTIME",
            135 => "DBTIMESTAMP",
            72 => "GUID",
            139 => "DBTIMESTAMP",

            _ => "UNKNOWN",
        };
    }

    public override void FetchAllIndexesAtOnce()
    {
        // All tables' indexes are cleared before one unfiltered pass, matching the columns
        // pattern.
        Tables.ForEach(t => t.ClearIndexes());
        FetchIndexes();
    }

    public override void FetchSingleTableIndexes(Table table)
    {
        table.ClearIndexes();
        FetchIndexes(table.Name);
    }

    protected virtual void FetchPrimaryKeys(QualifiedName? tableNameFilter = null)
    {
        // Positions in the primary keys rowset, filled by the reader lambda before rows are
        // handled.
        int tableNameIndex = -1,
            tableSchemaIndex = -1,
            ordinalIndex = -1,
            indexNameIndex = -1,
            columnNameIndex = -1;

        Table? table = null;
        // The key that rows with an ordinal above 1 add their columns to.
        Index? pk = null;

        ProcessRecordsSafe(
            () =>
            {
                object?[] restrictions = tableNameFilter is null
                    ? []
                    : new object?[] { null, tableNameFilter.HasParent() ? tableNameFilter.Parent : null, tableNameFilter.Name, null };
                var indexInfo = NativeConnection.GetOleDbSchemaTable(OleDbSchemaGuid.Primary_Keys, restrictions);
                // Sorting by table, schema and ordinal puts each key's columns in order, with
                // ordinal 1 first.
                indexInfo.DefaultView.Sort = "TABLE_NAME,TABLE_SCHEMA,ORDINAL";
                return indexInfo.DefaultView.ToTable();
            },
            record =>
            {
                var ordinal = record[ordinalIndex].ToInteger();
                var primaryColumn = record[columnNameIndex].ToString();

                // A new key starts on ordinal 1, or whenever no table is current. With rows
                // ordered 1, 2 for one table, the first row creates the key and the second adds a
                // second column to it.
                if (table is null || ordinal == 1)
                {
                    var tableSchema = record[tableSchemaIndex].ToNullableString();
                    var tableName = record[tableNameIndex].ToString();
                    var indexName = record[indexNameIndex].ToString();

                    if (!SetTableForFetch(new QualifiedName(tableSchema, tableName), ref table, nameof(FetchPrimaryKeys)))
                    {
                        // Clearing table makes the next row of the same key repeat the lookup,
                        // instead of adding columns to an earlier table's key.
                        table = null;
                        return;
                    }

                    // The key is created as an index of type Primary, named from the value at
                    // indexNameIndex.
                    pk = table.AddIndex(indexName, IndexType.Primary);
                }

                // Reached only after a row has set pk, because a null table forces the branch
                // above.
                pk!.AddColumn(primaryColumn);
            },
            reader =>
            {
                tableNameIndex = reader.GetOrdinal("TABLE_NAME");
                tableSchemaIndex = reader.GetOrdinal("TABLE_SCHEMA");
                ordinalIndex = reader.GetOrdinal("ORDINAL");
                // indexNameIndex is read from PK_NAME, and its value names the primary
                // index.
                indexNameIndex = reader.GetOrdinal("PK_NAME");
                columnNameIndex = reader.GetOrdinal("COLUMN_NAME");
                // ReSharper disable once RedundantJumpStatement
                return;
            });
    }

    /// <summary>
    /// https://learn.microsoft.com/en-us/previous-versions/windows/desktop/ated/dbschemaindexcolumns-rowset
    /// </summary>
    protected virtual void FetchIndexes(QualifiedName? tableNameFilter = null)
    {
        int tableNameIndex = -1,
            tableSchemaIndex = -1,
            ordinalIndex = -1,
            columnNameIndex = -1,
            indexNameIndex = -1,
            uniqueIndex = -1,
            typeIndex = -1,
            collationIndex = -1;

        // The table and index of the previous row, carried across rows so that later columns join
        // the same index.
        Table? table = null;
        Index? index = null;

        ProcessRecordsSafe(
            () =>
            {
                object?[] restrictions = tableNameFilter is null
                    ? []
                    : new object?[] { null, tableNameFilter.HasParent() ? tableNameFilter.Parent : null, tableNameFilter.Name, null };
                var indexInfo = NativeConnection.GetOleDbSchemaTable(OleDbSchemaGuid.Indexes, restrictions);
                // Sorting by table, schema, index name and ordinal position keeps each index's
                // columns together and in key order.
                indexInfo.DefaultView.Sort = "TABLE_NAME,TABLE_SCHEMA,INDEX_NAME,ORDINAL_POSITION";
                return indexInfo.DefaultView.ToTable();
            },
            record =>
            {
                var ordinal = record[ordinalIndex].ToInteger();
                var indexColumn = record[columnNameIndex].ToString();
                // A null collation is treated as ASC, which then counts as ascending below.
                var sortOrder = record[collationIndex].ToNullableString() ?? "ASC";

                // Like the primary keys, a new index starts on ordinal 1 or when no table is
                // current.
                if (table is null || ordinal == 1)
                {
                    var tableSchema = record[tableSchemaIndex].ToNullableString();
                    var tableName = record[tableNameIndex].ToString();
                    var indexName = record[indexNameIndex].ToString();
                    var unique = record[uniqueIndex].ToNullableBoolean() ?? false;
                    // The PRIMARY_KEY value is read as a boolean and decides whether the index is
                    // primary.
                    var primary = record[typeIndex].ToNullableBoolean() ?? false;

                    var tableQualifiedName = new QualifiedName(tableSchema, tableName);
                    if (!SetTableForFetch(tableQualifiedName, ref table, nameof(FetchIndexes)))
                    {
                        table = null;
                        return;
                    }

                    index = table.AddIndex(indexName);
                    // Primary takes precedence, so an index that is both primary and unique
                    // becomes Primary. When neither is set, the type AddIndex gave it is kept.
                    if (primary)
                    {
                        index.Type = IndexType.Primary;
                    }
                    else if (unique)
                    {
                        index.Type = IndexType.Unique;
                    }
                }

                /* descending order has value of 2 */
                var isDescending = int.TryParse(sortOrder, out var and) && and == 2;
                // A collation that parses to the integer 2 gives Descending. Any other value,
                // including the default ASC, gives Ascending.
                index!.AddColumn(indexColumn, isDescending ? Index.IndexDirection.Descending : Index.IndexDirection.Ascending);
            },
            reader =>
            {
                tableNameIndex = reader.GetOrdinal("TABLE_NAME");
                tableSchemaIndex = reader.GetOrdinal("TABLE_SCHEMA");
                ordinalIndex = reader.GetOrdinal("ORDINAL_POSITION");
                columnNameIndex = reader.GetOrdinal("COLUMN_NAME");
                indexNameIndex = reader.GetOrdinal("INDEX_NAME");
                uniqueIndex = reader.GetOrdinal("UNIQUE");
                typeIndex = reader.GetOrdinal("PRIMARY_KEY");
                // This column's name is resolved at run time through StringResolver, not written
                // as a literal.
                collationIndex = reader.GetOrdinal(StringResolver.GetString(1332317274));
                // ReSharper disable once RedundantJumpStatement
                return;
            });
    }

    /// <summary>
    /// https://learn.microsoft.com/en-us/previous-versions/windows/desktop/ated/dbschemaindexcolumns-rowset
    /// </summary>
    public override TableIndexInfo[] FetchAllIndexes()
    {
        // The shared IndexInfos list is emptied first, so each call returns only what this pass
        // finds.
        IndexInfos.Clear();
        int tableNameIndex = -1,
            tableConstraintNameIndex = -1,
            ordinalIndex = -1,
            tableSchemaIndex = -1;

        ProcessRecordsSafe(
            () =>
            {
                // An array of three nulls sets no restriction, so indexes of all tables are
                // returned.
                var indexInfo = NativeConnection.GetOleDbSchemaTable(OleDbSchemaGuid.Indexes, new object?[3]);
                // The sort is by table and index name only, not schema. Ordinal position sorts the
                // columns within each index.
                indexInfo.DefaultView.Sort = "TABLE_NAME,INDEX_NAME,ORDINAL_POSITION";
                return indexInfo.DefaultView.ToTable();
            },
            record =>
            {
                var ordinal = record[ordinalIndex].ToInteger();
                // Only the first column's row of each index creates an entry, so a three-column
                // index yields one TableIndexInfo.
                if (ordinal != 1)
                {
                    return;
                }

                var tableSchema = record[tableSchemaIndex].ToNullableString();
                var tableName = record[tableNameIndex].ToString();
                var constraintName = record[tableConstraintNameIndex].ToString();

                TableIndexInfo info = new()
                {
                    IndexName = constraintName,
                    TableName = new QualifiedName(tableSchema, tableName)
                };

                IndexInfos.Add(info);
            },
            reader =>
            {
                tableNameIndex = reader.GetOrdinal("TABLE_NAME");
                tableConstraintNameIndex = reader.GetOrdinal("INDEX_NAME");
                ordinalIndex = reader.GetOrdinal("ORDINAL_POSITION");
                tableSchemaIndex = reader.GetOrdinal("TABLE_SCHEMA");
                // ReSharper disable once RedundantJumpStatement
                return;
            });

        // ToArray returns a copy, so callers do not share the list that the next call clears.
        return IndexInfos.ToArray();
    }

    public override void FetchAllConstraintsAtOnce()
    {
        // Every table's constraints are cleared before the unfiltered pass fills them again.
        Tables.ForEach(a => a.ClearConstraints());
        FetchConstraints();
    }

    public override void FetchSingleTableConstraints(Table tableFilter)
    {
        tableFilter.ClearConstraints();
        FetchConstraints(tableFilter.Name);
    }

    /// <summary>
    /// https://learn.microsoft.com/en-us/previous-versions/windows/desktop/ated/dbschemaforeignkeys-rowset
    /// </summary>
    protected virtual void FetchConstraints(QualifiedName? tableNameFilter = null)
    {
        // Positions in the foreign keys rowset. Both the foreign-key side and the referenced side
        // are read.
        int ordinalPositionIndex = -1,
            fkTableNameIndex = -1,
            fkColumnNameIndex = -1,
            fkNameIndex = -1,
            updateRuleIndex = -1,
            deleteRuleIndex = -1,
            fkTableSchemaIndex = -1,
            fkColumnIndex = -1,
            tableNameIndex = -1,
            columnNameIndex = -1,
            tableSchemaIndex = -1;

        Table? table = null;
        // The constraint that later rows of the same key add their column pairs to.
        Constraint? fk = null;

        ProcessRecordsSafe(
            () =>
            {
                object?[] restrictions = tableNameFilter is null
                    ? []
                    : new object?[] { null, tableNameFilter.HasParent() ? tableNameFilter.Parent : null, tableNameFilter.Name, null };
                var indexInfo = NativeConnection.GetOleDbSchemaTable(OleDbSchemaGuid.Foreign_Keys, restrictions);
                // The sort puts each constraint's rows together, grouped by name, then by table,
                // column and ordinal.
                indexInfo.DefaultView.Sort = "FK_NAME,FK_TABLE_SCHEMA,FK_TABLE_NAME,FK_COLUMN_NAME,ORDINAL";
                return indexInfo.DefaultView.ToTable();
            },
            record =>
            {
                var tableName = record[fkTableNameIndex].ToString();
                // Rows with a blank FK_COLUMN_NAME are skipped before any state changes.
                if (record[fkColumnNameIndex].ToNullableString().IsNullOrWhiteSpace())
                {
                    return;
                }

                var ordinalPosition = record[ordinalPositionIndex].ToInteger();
                var fkColumn = record[fkColumnIndex].ToString();
                var fkColumns = record[tableNameIndex].ToString();

                // A new constraint starts on ordinal 1 or when no table is current. The update and
                // delete rules come only from that first row.
                if (table is null || ordinalPosition == 1)
                {
                    /* first instance of the columns*/
                    var constraintName = record[fkNameIndex].ToString();
                    var onUpdate = record[updateRuleIndex].ToString();
                    var onDelete = record[deleteRuleIndex].ToString();
                    var tableSchema = record[fkTableSchemaIndex].ToString();
                    var primaryColumns = record[columnNameIndex].ToString();
                    var primaryTableSchema = record[tableSchemaIndex].ToString();

                    QualifiedName tableQualifiedName = new(tableSchema, tableName);
                    QualifiedName foreignTableQualifiedName = new(primaryTableSchema, primaryColumns);

                    if (!SetTableForFetch(tableQualifiedName, ref table, nameof(FetchConstraints)))
                    {
                        // Resetting table makes the next row of this constraint repeat the lookup,
                        // rather than using a stale fk.
                        table = null;
                        return;
                    }

                    // The method name indicates an update is possible, so a constraint met again
                    // under the same name may update an existing entry. Its rules are then
                    // overwritten from this row.
                    fk = table.AddOrUpdateForeignKey(constraintName, foreignTableQualifiedName);
                    fk.UpdateAction = ParseForeignKeyAction(onUpdate);
                    fk.DeleteAction = ParseForeignKeyAction(onDelete);
                }

                // Every accepted row adds one column pair to the current constraint, including the
                // row that created it.
                fk!.AddFkColumn(fkColumn, fkColumns);
            },
            reader =>
            {
                ordinalPositionIndex = reader.GetOrdinal("ORDINAL");
                fkTableNameIndex = reader.GetOrdinal("FK_TABLE_NAME");
                fkColumnNameIndex = reader.GetOrdinal("FK_COLUMN_NAME");
                fkNameIndex = reader.GetOrdinal("FK_NAME");
                updateRuleIndex = reader.GetOrdinal("UPDATE_RULE");
                deleteRuleIndex = reader.GetOrdinal("DELETE_RULE");
                fkTableSchemaIndex = reader.GetOrdinal("FK_TABLE_SCHEMA");
                // The name of this column is resolved at run time through StringResolver.
                fkColumnIndex = reader.GetOrdinal(StringResolver.GetString(1332465754));
                tableNameIndex = reader.GetOrdinal("TABLE_NAME");
                columnNameIndex = reader.GetOrdinal("COLUMN_NAME");
                tableSchemaIndex = reader.GetOrdinal("TABLE_SCHEMA");
                // ReSharper disable once RedundantJumpStatement
                return;
            });
    }

    /// <summary>
    /// Comparison uses the upper-cased rule, so cascade in any case gives Cascade. Every other rule
    /// text, such as SET NULL, gives NoAction.
    /// </summary>
    internal static ForeignKeyAction ParseForeignKeyAction(string rule)
    {
        if (rule.ToUpper() == "CASCADE")
        {
            return ForeignKeyAction.Cascade;
        }

        return ForeignKeyAction.NoAction;
    }

    /// <summary>
    /// https://learn.microsoft.com/en-us/previous-versions/windows/desktop/ated/dbschemaforeignkeys-rowset
    /// </summary>
    public override TableFkInfo[] FetchAllForeignKeys()
    {
        // FkInfos is shared state, so it is emptied before the pass that refills it.
        FkInfos.Clear();
        int tableNameIndex = -1,
            fkConstraintNameIndex = -1,
            ordinalIndex = -1,
            fkTableNameIndex = -1,
            fkTableSchemaIndex = -1,
            pkTableNameIndex = -1,
            pkTableSchemaIndex = -1;

        ProcessRecordsSafe(
            () =>
            {
                // Six null restrictions return foreign keys for all tables.
                var columnInfo = NativeConnection.GetOleDbSchemaTable(OleDbSchemaGuid.Foreign_Keys, new object?[6]);
                columnInfo.DefaultView.Sort = "FK_NAME,FK_TABLE_SCHEMA,FK_TABLE_NAME,FK_COLUMN_NAME,ORDINAL";
                return columnInfo.DefaultView.ToTable();
            },
            record =>
            {
                var ordinal = record[ordinalIndex].ToInteger();
                // Only the ordinal 1 row of each constraint yields an entry, so a two-column key
                // is listed once.
                if (ordinal != 1)
                {
                    return;
                }

                // tableNameIndex holds the FK_COLUMN_NAME position here, so rows with a null
                // foreign-key column are skipped.
                if (record[tableNameIndex].ToNullableString() is null)
                {
                    return;
                }

                var fkTableSchema = record[fkTableSchemaIndex].ToString();
                var fkTableName = record[fkTableNameIndex].ToString();
                var fkConstraintName = record[fkConstraintNameIndex].ToString();
                var pkTableSchema = record[pkTableSchemaIndex].ToString();
                var pkTableName = record[pkTableNameIndex].ToString();

                // Each entry pairs the constraint name with the referencing table from the FK_
                // columns and the referenced table from the PK_ columns.
                TableFkInfo info = new()
                {
                    ConstraintName = new QualifiedName(fkConstraintName, false),
                    TableName = new QualifiedName(fkTableSchema, fkTableName),
                    ForeignTableName = new QualifiedName(pkTableSchema, pkTableName),
                };

                FkInfos.Add(info);
            },
            reader =>
            {
                ordinalIndex = reader.GetOrdinal("ORDINAL");
                fkTableSchemaIndex = reader.GetOrdinal("FK_TABLE_SCHEMA");
                fkTableNameIndex = reader.GetOrdinal("FK_TABLE_NAME");
                tableNameIndex = reader.GetOrdinal("FK_COLUMN_NAME");
                fkConstraintNameIndex = reader.GetOrdinal("FK_NAME");
                pkTableSchemaIndex = reader.GetOrdinal("PK_TABLE_SCHEMA");
                pkTableNameIndex = reader.GetOrdinal("PK_TABLE_NAME");
                // ReSharper disable once RedundantJumpStatement
                return;
            });

        // Returns a copy of the list, built fresh on every call.
        return FkInfos.ToArray();
    }

    /// <summary>
    /// Returns a <see cref="DbParameter"/> for the specified name, direction, type and size.
    /// </summary>
    protected override DbParameter GetParameter(string name, ParameterDirection direction, ColumnType dataType, int size)
    {
        // The size is passed straight to OleDbParameter together with the type converted by
        // NativeDataType.
        return new OleDbParameter(name, NativeDataType(dataType), size) { Direction = direction };
    }

    public override DbParameter GetParameter(CommandParameter parameter)
    {
        // The value is passed first, and OleDbType is then set from the model type, so the type
        // comes from the ColumnType and not from the value.
        return new OleDbParameter(parameter.Name!, parameter.Value) { OleDbType = NativeDataType(parameter.Type) };
    }

    /// <summary>
    /// OLE DB commands take positional ? markers whatever the index, so parameters must be added in
    /// the same order as they appear in the SQL.
    /// </summary>
    public override string ParameterPlaceholder(int index) => "?";

    /// <summary>
    /// Get the <see cref="OleDbType"/> that <see cref="OleDbConnection"/> understands.
    /// </summary>
    /// <param name="type">A <see cref="ColumnType"/> to convert to the native data type.</param>
    /// <returns>The matching <see cref="OleDbType"/> value.</returns>
    public static OleDbType NativeDataType(ColumnType type)
    {
        // The switch has no discard arm, so a ColumnType not listed here throws
        // SwitchExpressionException. Several model types share one native type. For example,
        // TIMESPAN and INTERVAL are sent as Double, TIMESTAMP_BIN as Binary, and the ROWID types
        // as Char.
        return type switch
        {
            ColumnType.I1 => OleDbType.TinyInt,
            ColumnType.UI1 => OleDbType.UnsignedTinyInt,
            ColumnType.I2 => OleDbType.SmallInt,
            ColumnType.UI2 => OleDbType.UnsignedSmallInt,
            ColumnType.I3 or ColumnType.UI3 or ColumnType.I4 or ColumnType.YEAR => OleDbType.Integer,
            ColumnType.UI4 => OleDbType.UnsignedInt,
            ColumnType.I8 => OleDbType.BigInt,
            ColumnType.UI8 => OleDbType.UnsignedBigInt,
            ColumnType.FLOAT or ColumnType.DOUBLE or ColumnType.TIMESPAN or ColumnType.INTERVAL => OleDbType.Double,
            ColumnType.MONEY_FRAC4 or ColumnType.MONEY_FRAC2 or ColumnType.SMALLMONEY_mssql => OleDbType.Currency,
            ColumnType.DECIMAL => OleDbType.Decimal,
            ColumnType.TIME => OleDbType.DBTime,
            ColumnType.DATE => OleDbType.DBDate,
            ColumnType.DATETIME or ColumnType.DATETIME2_mssql or ColumnType.SMALLDATETIME_mssql => OleDbType.Date,
            ColumnType.TIMESTAMP or ColumnType.TIMESTAMP_WITH_TZ => OleDbType.DBTimeStamp,
            ColumnType.TIMESTAMP_BIN => OleDbType.Binary,
            ColumnType.CHAR or ColumnType.NCHAR => OleDbType.Char,
            ColumnType.ROWID_ora or ColumnType.UROWID_ora => OleDbType.Char,
            ColumnType.VARCHAR
         or ColumnType.NVARCHAR
         or ColumnType.ENUM
         or ColumnType.SET_mysql => OleDbType.VarChar,
            ColumnType.BIT or ColumnType.BOOLEAN => OleDbType.Boolean,
            ColumnType.BINARY
         or ColumnType.IMAGE_mssql
         or ColumnType.BLOB
         or ColumnType.TINYBLOB_mysql
         or ColumnType.MEDIUMBLOB_mysql
         or ColumnType.LONGBLOB_mysql
         or ColumnType.RAW_ora
         or ColumnType.LONG_RAW_ora => OleDbType.Binary,
            ColumnType.VARBINARY
         or ColumnType.VARBINARYMAX_mssql => OleDbType.LongVarBinary,
            ColumnType.VARCHARMAX_mssql
         or ColumnType.TEXT
         or ColumnType.TINYTEXT_mysql
         or ColumnType.MEDIUMTEXT_mysql
         or ColumnType.LONGTEXT_mysql
         or ColumnType.XML
         or ColumnType.LONG_ora => OleDbType.LongVarChar,
            ColumnType.NVARCHARMAX_mssql
         or ColumnType.NTEXT => OleDbType.LongVarWChar,
            ColumnType.GUID => OleDbType.Guid,
        };
    }
}
