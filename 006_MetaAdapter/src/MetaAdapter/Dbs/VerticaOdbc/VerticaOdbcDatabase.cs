/*
 * Registers a Vertica ODBC adapter and loads catalog metadata into the shared model. Each fetch
 * runs a catalog query through GetReader and copies each row into schemas, tables, columns,
 * primary-key indexes or foreign-key constraints. Per-table fetches and all-at-once fetches share
 * ReadColumnDetails and the same row handling. The all-at-once variants and both constraint
 * readers resolve names with FindTable, so the table list must be fetched first or those rows are
 * skipped. Size estimates come from one async query, drop statements wrap resolved text around
 * expanded names, and loading always picks bulk mode.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Threading.Tasks;
using Meta;
using MetaAdapter.Dbs.Odbc;
using Meta.Interfaces;
using Meta.Model;
using Meta.Writer;
using Util;
using Meta.Extensions;
using System.Linq;
using Util.Extensions;
using Index = Meta.Model.Index;

namespace MetaAdapter.Dbs.VerticaOdbc;

public class VerticaOdbcDatabase : OdbcDatabase
{
    public VerticaOdbcDatabase(Server parentServer, string name)
        : base(parentServer, name) { }

    /// <summary>
    /// Builds a VerticaOdbcServer from info, uses info.Database as the database name, and keeps
    /// info in Info.
    /// </summary>
    public VerticaOdbcDatabase(ConnInfo info)
        : this(new VerticaOdbcServer(info), info.Database) => Info = info;

    /// <summary>
    /// Registers both factories under EngineType.VerticaOdbc so the shared model creates this
    /// database and VerticaOdbcColumn for this engine; it must run before either factory is looked
    /// up.
    /// </summary>
    public new static void Creator()
    {
        IDatabase.creators[EngineType.VerticaOdbc] = info => new VerticaOdbcDatabase(info);
        TableColumn.Creator[EngineType.VerticaOdbc] = (engine, colName) => new VerticaOdbcColumn(colName, engine);
    }

    public override bool CanReadAllMetadataAtOnce => true;

    public override ApproximateTableSizesMode ApproximateTableSizesCapability => ApproximateTableSizesMode.AllTables;

    public override IBulkLoader NewBulkLoader(BulkLoaderSettings settings) =>
        new VerticaOdbcBulkLoader(this, settings);

    public override string DefaultSchema => StringResolver.GetString(1332450110);

    /// <summary>
    /// Clears first so a repeated call replaces the schema list rather than appending duplicates.
    /// </summary>
    public override void FetchSchemas()
    {
        ClearSchemas();
        using var reader = GetReader(StringResolver.GetString(1332367468));
        while (reader.Read())
            AddSchema(reader[StringResolver.GetString(1332328251)].ToString());
    }

    public override void FetchTables(bool includeViews)
    {
        // Every row becomes a table named from its schema and name columns; the previous list is
        // cleared first.
        ClearTables();
        using var reader = GetReader(StringResolver.GetString(1332367515));
        while (reader.Read())
            AddTable(new QualifiedName(reader[StringResolver.GetString(1332328389)].ToString(), reader[StringResolver.GetString(1332328400)].ToString()));
    }

    public override void FetchSingleTableColumns(Table table, bool includeViews)
    {
        // The query is a resolved prefix, a SqlCondition matching this table's schema and name,
        // and a resolved suffix; rows are handled exactly as in FetchAllTableColumnsAtOnce.
        string sql = StringResolver.GetString(1332367645) + table.Name.SqlCondition(Engine, StringResolver.GetString(1332328389), StringResolver.GetString(1332328400)) + StringResolver.GetString(1332368961);
        table.ClearColumns();

        using var reader = GetReader(sql);
        while (reader.Read())
        {
            var c = table.AddColumn(reader[StringResolver.GetString(1332327424)].ToString());
            ReadColumnDetails(reader, table, c);
        }
    }

    /// <summary>
    /// Fills nullability, type, precision, scale, identity and default of c from the reader's
    /// current row; both column fetchers call it so per-table and bulk reads give identical
    /// columns.
    /// </summary>
    private void ReadColumnDetails(IDataReader reader, Table table, Meta.Model.TableColumn c)
    {
        // The row holds a nullable flag, so it is negated into NotNull.
        c.NotNull = !Convert.ToBoolean(reader[StringResolver.GetString(1332232540)]);
        var t = c.DataType;
        // The type name is cut at the first '(', so "varchar(80)" reaches ParseTypeName as
        // "varchar"; size comes from the separate columns below.
        string typeName = ((string)reader[StringResolver.GetString(1332232558)]).Split('(')[0];
        c.ParseTypeName(typeName);

        object prec = reader[StringResolver.GetString(1332237591)];
        object octetLen = reader[StringResolver.GetString(1332237622)];
        object scale = reader[StringResolver.GetString(1332237790)];

        // Non-numeric types take the precision column when it is not null; numeric types, or rows
        // with a null precision, fall back to the octet-length column when present.
        if (!(prec is DBNull) && !c.DataType.ColumnType.IsNumber())
            t.Precision = Convert.ToInt32(prec);
        else if (octetLen != DBNull.Value)
            t.Precision = Convert.ToInt32(octetLen);

        // Known VARCHAR and NVARCHAR precision is halved, e.g. 200 becomes 100; -1 is left as is
        // and is tested below.
        if (t.Precision != -1 && t.ColumnType is ColumnType.VARCHAR or ColumnType.NVARCHAR)
            t.Precision /= 2;

        if (scale != DBNull.Value)
            t.Scale = Convert.ToInt32(scale);

        c.Incrementing = Convert.ToBoolean(reader[StringResolver.GetString(1332232669)]);
        // Variable-length types still at precision -1 are switched to their unbounded
        // counterparts.
        if (t.ColumnType == ColumnType.VARCHAR && t.Precision == -1)
            t.ColumnType = ColumnType.VARCHARMAX_mssql;
        else if (t.ColumnType == ColumnType.NVARCHAR && t.Precision == -1)
            t.ColumnType = ColumnType.NVARCHARMAX_mssql;
        else if (t.ColumnType == ColumnType.VARBINARY && t.Precision == -1)
            t.ColumnType = ColumnType.VARBINARYMAX_mssql;

        // The default is parsed against the column type; for known non-text types a default whose
        // text equals a fixed resolved value is dropped.
        c.Default = Engine.ParseDefaultValue(reader[StringResolver.GetString(1332237802)].AsString(), c.DataType.ColumnType);
        if (!t.IsUnknown && !t.ColumnType.IsText() && c.Default.ToString() == StringResolver.GetString(1332330924))
            c.Default.Clear();
    }

    public override void FetchSingleTableIndexes(Table table)
    {
        table.ClearIndexes();
        string sql = StringResolver.GetString(1332370242) + table.Name.SqlCondition(Engine, StringResolver.GetString(1332368259), StringResolver.GetString(1332368368));
        using var reader = GetReader(sql);
        while (reader.Read())
        {
            string indName = reader[StringResolver.GetString(1332314609)].ToString();
            string colName = reader[StringResolver.GetString(1332327424)].ToString();
            // Only rows whose constraint-type column matches a resolved value are kept, all typed
            // Primary; rows of a composite key append to the index found by name, in row order.
            if (reader[StringResolver.GetString(1332238599)].ToString() == StringResolver.GetString(1332463443))
            {
                var ind = table.FindIndex(indName) ?? table.AddIndex(indName);
                ind.Type = IndexType.Primary;
                ind.AddColumn(colName);
            }
        }
    }

    public override void FetchSingleTableConstraints(Table table)
    {
        string sql = StringResolver.GetString(1332369152) + table.Name.SqlCondition(Engine, StringResolver.GetString(1332328389), StringResolver.GetString(1332328400)) + StringResolver.GetString(1332368961);
        table.ClearConstraints();
        using var reader = GetReader(sql);
        while (reader.Read())
        {
            // Position 1 starts a new constraint and later positions find it by name and add the
            // next column pair, so position 1 must come before the rest of the same constraint.
            int consPos = Convert.ToInt32(reader[StringResolver.GetString(1332314527)]);
            var fTable = FindTable(new QualifiedName((string)reader[StringResolver.GetString(1332368450)], (string)reader[StringResolver.GetString(1332368487)]));
            // A key whose referenced table is not in the loaded table list is skipped entirely.
            if (fTable != null)
            {
                string consName = reader[StringResolver.GetString(1332314609)].ToString();
                var cons = consPos == 1 ? table.AddConstraint(consName) : table.FindConstraint(consName);
                cons.Type = ConstraintType.ForeignKey;
                cons.ForeignTableName = fTable.Name;
                cons.AddFkColumn(reader[StringResolver.GetString(1332327424)].ToString(), reader[StringResolver.GetString(1332368394)].ToString());
            }
        }
    }

    public override TableFkInfo[] FetchAllForeignKeys()
    {
        using var reader = GetReader(StringResolver.GetString(1332368736));
        // FkInfos is cleared before reading, so the returned array holds only this call's rows.
        FkInfos.Clear();
        while (reader.Read())
        {
            var table = new QualifiedName(reader[StringResolver.GetString(1332328389)].AsString(), reader[StringResolver.GetString(1332328400)].ToString());
            var fTable = new QualifiedName(reader[StringResolver.GetString(1332368450)].AsString(), reader[StringResolver.GetString(1332368487)].ToString());
            var fkName = new QualifiedName(reader[StringResolver.GetString(1332314609)].ToString(), NameComparisonMode);
            FkInfos.Add(new TableFkInfo { ConstraintName = fkName, TableName = table, ForeignTableName = fTable });
        }

        return FkInfos.ToArray();
    }

    public override void FetchAllTableColumnsAtOnce()
    {
        // All columns are cleared up front, then each row is appended to its table; rows for
        // tables not in the list are dropped.
        string sql = StringResolver.GetString(1332370424);
        foreach (var table in Tables)
            table.ClearColumns();

        using var reader = GetReader(sql);
        while (reader.Read())
        {
            var tableName = new QualifiedName((string)reader[StringResolver.GetString(1332328389)], (string)reader[StringResolver.GetString(1332328400)]);
            var table = FindTable(tableName);
            if (table != null)
            {
                var c = table.AddColumn(reader[StringResolver.GetString(1332327424)].ToString());
                ReadColumnDetails(reader, table, c);
            }
        }
    }

    public override void FetchAllIndexesAtOnce()
    {
        using var reader = GetReader(StringResolver.GetString(1332369659));
        // The last matched table name is cached, and lookup and ClearIndexes run only when the
        // name changes. One table's rows must be contiguous, or a later run clears indexes built
        // earlier. Tables without rows keep their old indexes.
        var compTableName = new QualifiedName();
        Table table = null;
        while (reader.Read())
        {
            // A null schema becomes an empty string before the name is built.
            var tableName = new QualifiedName(reader[StringResolver.GetString(1332328389)] is DBNull ? string.Empty : (string)reader[StringResolver.GetString(1332328389)], (string)reader[StringResolver.GetString(1332328400)]);
            if (tableName != compTableName)
            {
                table = FindTable(tableName);
                // The cache is not updated on a miss, so every following row of an unknown table
                // repeats the lookup and is skipped.
                if (table is null)
                    continue;
                compTableName = tableName;
                table.ClearIndexes();
            }

            string indName = reader[StringResolver.GetString(1332314609)].ToString();
            string colName = reader[StringResolver.GetString(1332327424)].ToString();
            if (reader[StringResolver.GetString(1332238599)].ToString() == StringResolver.GetString(1332463443))
            {
                var ind = table.FindIndex(indName) ?? table.AddIndex(indName);
                ind.Type = IndexType.Primary;
                ind.AddColumn(colName);
            }
        }
    }

    public override void FetchAllConstraintsAtOnce()
    {
        string sql = StringResolver.GetString(1332368430);
        // Unlike indexes, constraints are cleared on every table before reading, so tables without
        // rows end up with none.
        Tables.ForEach(t => t.ClearConstraints());
        using var reader = GetReader(sql);
        var compTableName = new QualifiedName();
        Table table = null;
        while (reader.Read())
        {
            var tableName = new QualifiedName(reader[StringResolver.GetString(1332328389)].AsString(), (string)reader[StringResolver.GetString(1332328400)]);
            if (tableName != compTableName)
            {
                table = FindTable(tableName);
                if (table is null)
                    continue;
                compTableName = tableName;
            }

            int consPos = Convert.ToInt32(reader[StringResolver.GetString(1332314527)]);
            var fTable = FindTable(new QualifiedName((string)reader[StringResolver.GetString(1332368450)], (string)reader[StringResolver.GetString(1332368487)]));
            if (fTable != null)
            {
                string consName = reader[StringResolver.GetString(1332314609)].ToString();
                var cons = consPos == 1 ? table.AddConstraint(consName) : table.FindConstraint(consName);
                cons.Type = ConstraintType.ForeignKey;
                cons.ForeignTableName = fTable.Name;
                cons.AddFkColumn(reader[StringResolver.GetString(1332327424)].ToString(), reader[StringResolver.GetString(1332368394)].ToString());
            }
        }
    }

    public override async Task<(bool Success, TableSizeInformation[] Sizes)> GetApproximateTableSizesAsync(
        QualifiedName[] tableNames)
    {
        // One query covers all requested tables. Each row gives schema, name, bytes and record
        // count, Partition is fixed at 1, and the Faster flag is always true.
        string sql = StringResolver.GetString(1332367928) + GetTableFilterSql(tableNames, StringResolver.GetString(1332368368), StringResolver.GetString(1332368259)) + StringResolver.GetString(1332368296);
        var result = new List<TableSizeInformation>();
        await using DbDataReader reader = GetDbReader(sql);
        while (await reader.ReadAsync())
        {
            result.Add(new TableSizeInformation
            {
                Name = new QualifiedName(reader[StringResolver.GetString(1332328251)].ToString(), reader[StringResolver.GetString(1332328400)].ToString()),
                Bytes = reader[StringResolver.GetString(1332328381)].ToLong(),
                RecordCount = reader[StringResolver.GetString(1332246125)].ToLong(),
                Partition = 1
            });
        }

        return (true, result.ToArray());
    }

    public override string DropTableDdl(QualifiedName tableName) =>
        StringResolver.GetString(1332237948) + Expanded(tableName) + StringResolver.GetString(1332330969);

    /// <summary>
    /// Connects if needed, runs two statements with a 30 timeout, the second built around
    /// Name.Name, then closes the connection even if it was open before the call.
    /// </summary>
    public override void DropDatabase()
    {
        if (!Connected)
            Connect();

        ExecuteSql(StringResolver.GetString(1332236297), 30);
        ExecuteSql(StringResolver.GetString(1332236334) + Name.Name + StringResolver.GetString(1332330370), 30);
        if (Connected)
            Disconnect();
    }

    public override string DropIndexDdl(Index index)
    {
        // Non-primary indexes use the base statement; a primary key is dropped through a statement
        // built from its table name only, without the index name.
        if (!index.IsPrimary)
            return base.DropIndexDdl(index);

        return StringResolver.GetString(1332314960) + Expanded(index.TableName) + StringResolver.GetString(1332247838);
    }

    public override LoadMode OptimalLoadMode(IEnumerable<ColumnDataType> dataTypes)
    {
        // Bulk mode is chosen whatever the column types are.
        return LoadMode.Bulk;
    }
}
