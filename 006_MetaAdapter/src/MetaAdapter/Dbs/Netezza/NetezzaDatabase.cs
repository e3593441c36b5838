/*
 * Reads catalog metadata from the warehouse over ODBC into the shared model, then trims values
 * before they are written. FetchSchemas and FetchTables register names first; column, index and
 * constraint readers then attach rows to those tables through TryGetTable, so the table list must
 * be loaded before them. Each reader builds one SQL text from inherited catalog names and filter
 * helpers and streams rows through ProcessRecordsSafe. Index and constraint readers group
 * multi-row items by keeping the current object in a captured variable, which the row whose
 * position is 1 resets. Size and distribution readers return arrays instead of changing model
 * state.
 */
using System.Data;
using Meta;
using Meta.Extensions;
using Meta.Interfaces;
using Meta.Model;
using Util.Extensions;
using static Util.Extensions.ObjectExtensions;
using static Util.Extensions.StringExtensions;
using MetaAdapter.Dbs.Odbc;
using Constraint = Meta.Model.Constraint;
using Index = Meta.Model.Index;

namespace MetaAdapter.Dbs.Netezza;

/// <summary>
/// Creator maps the engine type to this class in the shared factories, and the flags below let
/// callers read all metadata in one pass, use multi-column distribution and ask for sizes of all
/// tables.
/// </summary>
public partial class NetezzaDatabase : OdbcDatabase
{
	public NetezzaDatabase(Server parentServer, string name) : base(parentServer, name) { }

    /// <summary>
    /// Builds its own ODBC server from the connection info and uses the DSN as the database name;
    /// Info is assigned only after the chained constructor has run.
    /// </summary>
    public NetezzaDatabase(ConnInfo info) : this(new NetezzaOdbcServer(info), info.OdbcDsn) { Info = info; }

	/// <summary>
	/// Must run before a database or column of this engine type is created; calling it again
	/// replaces the same dictionary entries rather than adding more.
	/// </summary>
	public static void Creator()
	{
		IDatabase.creators[EngineType.Netezza] = info => new NetezzaDatabase(info);
		TableColumn.Creator[EngineType.Netezza] = (engine, name) => new OdbcColumnItem(name, engine);
	}

    #region Overridden Properties

	public override bool CanReadAllMetadataAtOnce => true;

	public override bool SupportsDistribution => true;

	public override bool SupportsMultiColumnDistribution => true;

    public override ApproximateTableSizesMode ApproximateTableSizesCapability => ApproximateTableSizesMode.AllTables;

    /// <summary>
    /// Identifier lookups compare names without regard to case, in uppercased form.
    /// </summary>
    public override IdentifierComparisonMode NameComparisonMode => IdentifierComparisonMode.UppercasedInsensitive;

	protected override string SchemasSystem => @"Schema";

	#endregion

	#region Netezza-Only:  Schemas

    public override void FetchSchemas()

	{

		// Clearing first means a repeated call replaces the previous schema list instead of adding
		// to it.
		ClearSchemas();

		

		// Only rows whose current_valid is 'VALID' are kept, and SchemaSystemFilter limits which
		// schemas are returned.
		string sql = $@"

		select 
			{Q(SchemaName)},
			{Q(DatabaseName)}
		from {SchemasSystem}
		where {SchemaSystemFilter(SchemaName)} and current_valid = 'VALID'
		";

		ProcessRecordsSafe(sql, reader =>
			{
			var schemaName = (string)reader[SchemaName];
			AddSchema(schemaName);
			});
	}

	/// <summary>
	/// Read from Info on every use, so the IN list follows the current connection settings:
	/// 'TABLE', 'VIEW' when views are included, otherwise 'TABLE' alone.
	/// </summary>
	string IfIncludeViews => Info.IncludeViews ? "'TABLE', 'VIEW'" : "'TABLE'";

	#endregion

	#region Netezza-Only:  Tables

    public override Table NewTable(QualifiedName name)
	{
		// Tables created through AddTable are built here, so each one is an ODBC-bound table tied
		// to this database.
		return new OdbcBoundTable(name, this);
	}

	public override void FetchTables(bool includeViews)
	{
		ClearTables();

		var sql = $@"
			select 
                {Q(DatabaseName)},
				{Q(SchemaName)},
				{Q(TableName)},
				description
			from {TablesSystem}
			where ( type in ( {IfIncludeViews} ) )
				and {SchemaSystemFilter(SchemaName)} and current_valid = 'VALID'
		";

		ProcessRecordsSafe(sql, reader =>
			{
			var schemaName = (string)reader[SchemaName];
			var tableName = (string)reader[TableName];
			// The cast to object makes the object extension ToNullableString handle the raw reader
			// value for the comment.
			var comment = ((object)reader[@"description"]).ToNullableString();

			// Each row adds one table keyed by schema and table name, so tables in different
			// schemas with the same name stay separate.
			AddTable(new QualifiedName(schemaName, tableName), comment);
			});
	}

	public override async Task<(bool Success, TableSizeInformation[] Sizes)> GetApproximateTableSizesAsync(QualifiedName[] tableNameFilter)
	{
		var filter = GetTableFilterSql(tableNameFilter, SchemaName, TableName);

		// Tables are joined to pg_class by name; the left join keeps tables with no matching
		// relation, and they report null counts. Bytes are pages times 4096, so 10 pages give
		// 40960 bytes, while a null page count stays null instead of becoming zero.
		string sql = $@"
			select 
                {Q(DatabaseName)},
				{Q(SchemaName)},
				{Q(TableName)},
				reltuples,
				case when relpages is not null
					then relpages * 4096
					else null
				end as bytes
			from {TablesSystem} t
			left join pg_class on pg_class.relname = t.{TableName} -- put a ~ in this equation and it just won't work in DataGrip
				and relkind = 'r'
			where {SchemaSystemFilter(SchemaName)} {filter} and current_valid = 'VALID'
		";

		var list = new List<TableSizeInformation>();

		await ProcessRecordsSafeAsync(sql, reader =>
			{
			var schemaName = (string)reader[SchemaName];
			var tableName = (string)reader[TableName];

			var recordCount = reader[@"reltuples"].ToNullableLong();
			var bytes = reader[@"bytes"].ToNullableLong();

			list.Add(new TableSizeInformation
				{
				Name = new QualifiedName(schemaName, tableName),
				RecordCount = recordCount,
				Bytes = bytes,
                });
			});

		// Success is true whenever the method returns, including when no row matched and the array
		// is empty.
		return (true, list.ToArray());
	}
    #endregion

    #region Netezza-Only:  Distribution

    public override Task<(QualifiedName Table, string Type, string[] Columns)[]> FetchDistributionPolicies(QualifiedName tableNameFilter = null)
	{
		var where = TableFilter(tableNameFilter, SchemaName, TableName);

        // The dist CTE keeps distribution positions 1 to 4, distinfo pivots them into one row per
        // relation, and distattr maps each position back to a column name. For example, keys a and
        // b give attname1 a, attname2 b and nulls in the other two slots.
        var sql = $@"
			with dist as (
                select
                    attrelid,
                    attnum,
                    attname,
                    attseqnum
                from {TableDistributionSystem} join {TableColumnsSystem}
                    on attrelid = objid
                where attseqnum between 1 and 4
			), distinfo as (
                select 
                    attrelid,
                    max(case when attseqnum = 1 then attnum end) as attnum1,
	                max(case when attseqnum = 2 then attnum end) as attnum2,
	                max(case when attseqnum = 3 then attnum end) as attnum3,
	                max(case when attseqnum = 4 then attnum end) as attnum4
                from dist
                group by attrelid
			), distattr as (
                select  distinfo.attrelid,
                        case when attnum1 is not null then dist1.attname end as attname1,
                        case when attnum2 is not null then dist2.attname end as attname2,
                        case when attnum3 is not null then dist3.attname end as attname3,
                        case when attnum4 is not null then dist4.attname end as attname4
                from distinfo
                    left outer join dist as dist1 on dist1.attrelid = distinfo.attrelid and dist1.attnum = distinfo.attnum1
                    left outer join dist as dist2 on dist2.attrelid = distinfo.attrelid and dist2.attnum = distinfo.attnum2
                    left outer join dist as dist3 on dist3.attrelid = distinfo.attrelid and dist3.attnum = distinfo.attnum3
                    left outer join dist as dist4 on dist4.attrelid = distinfo.attrelid and dist4.attnum = distinfo.attnum4
		    )
            select
                {Q(DatabaseName)},
                {Q(SchemaName)},
                {Q(TableName)},
                case
                    when ast.distype = 0  then 'AUTO'
                    when ast.distype = 1  then 'EVEN'
                    when ast.distype = 2  then 'KEY'
                    when ast.distype = 4  then 'KEY'
                    when ast.distype = 3  then 'EVEN'
                    when ast.distype = 5  then 'KEY'
                    when ast.distype = 7  then 'TEMP'
                    when ast.distype = 8  then 'REPLACEA'
                    when ast.distype = 9  then 'UNIQUE'
                    when ast.distype = 10 then 'DIMENSION'
                    when ast.distype = 11 then 'TERASYS'
                    else to_char(ast.distype, '9999999')
                end as {DistributionStyle},
			    case when ast.distype = 9 or ast.distype = 5
				    then concat( distattr.attname1, ',', distattr.attname2, ',', distattr.attname3, ',', distattr.attname4 )
                when ast.distype = 2 or ast.distype = 4
                    then concat( distattr.attname1, ',', distattr.attname2, ',', distattr.attname3, ',', distattr.attname4 )
                    else null
                end as {DistributionKeys}
            from {TablesSystem} as tab
                left join {TableSizeView} as ast on tab.objid = ast.objid
                left outer join distattr on distattr.attrelid = tab.objid
            where {SchemaSystemFilter(SchemaName)} {where} and current_valid = 'VALID'
		";

        var list = new List<string>();
		var resultSet = new List<(QualifiedName TableName, string DistributionStyle, string[] DistributionKeys)>();

        // The query runs synchronously here, and the finished array is returned as an already
        // completed task.
        ProcessRecordsSafe(sql, reader =>
			{
			var schemaName = (string)reader[SchemaName];
			var tableName = (string)reader[TableName];
			var seqNum = reader[@"seqnum"].ToInteger();
			var distributionKey = (string)reader[@"distkey"];

			// A row whose seqnum is 1 starts a new key list. Each row then appends its key and
			// adds a result entry that holds a copy of the list so far.
			if (seqNum == 1) list.Clear();

			list.Add(distributionKey);
			var qualifiedName = new QualifiedName(schemaName, tableName);
			resultSet.Add((qualifiedName, "EVEN", list.ToArray()));
	    });
		return resultSet.ToArray().ToTask();
	}

    #endregion

    #region Netezza-Only:  Columns

    public override void FetchAllTableColumnsAtOnce()
	{
		// Every table is cleared first because the unfiltered query adds columns back for all
		// tables in a single pass.
		Tables.ForEach(table => { table.ClearColumns(); });

		FetchTableColumns();
	}

	public override void FetchSingleTableColumns(Table table, bool includeViews)
	{
		table.ClearColumns();

		FetchTableColumns(table.Name);
	}

	public void FetchTableColumns(QualifiedName tableNameFilter = null)

	{
		var filter = GetTableFilterSql(tableNameFilter, TableName, SchemaName);

		var sql = $@"
			select 
                {Q(DatabaseName)},
				{Q(SchemaName)},
				{Q(TableName)},
				attnum,
				attname,
				not ( attnotnull or attisdist ) as nullable,
				description,
				adsrc,
				{TableColumnsSystem}.atttypid,
				atttypmod,
				attlen

			from {TableColumnsSystem}
				left join {ColumnDefaultSystem} using (starelid, attnum)
				left join pg_catalog.pg_description on {TableColumnsSystem}.attrelid = pg_description.objoid and {TableColumnsSystem}.attnum = pg_description.objsubid
				join pg_catalog.pg_type on pg_type.oid = {TableColumnsSystem}.atttypid

            where {IfIncludeViews} and {SchemaSystemFilter(SchemaName)} and current_valid = 'VALID'
			 {filter}
			order by attnum
		";

		// This variable is shared across rows by the closure, but each row looks its table up
		// again through TryGetTable.
		Table currentTable = null;


		ProcessRecordsSafe(sql, reader =>
			{
			var schemaName = (string)reader[SchemaName];
			var tableName = (string)reader[TableName];
			int ordinalPosition = reader[@"attnum"].ToInteger();	//https://www.postgresql.org/docs/9.3/catalog-pg-attribute.html
			var columnName = (string)reader[@"attname"];
			// The SQL counts a column as nullable only when it is neither declared not null nor
			// used for distribution.
			bool isNullable = (bool)reader[@"nullable"];

			var description = ((object)reader[@"description"]).ToNullableString();
			var defaultValue = ((object)reader[@"adsrc"]).ToNullableString();
			int dataTypePackedRepresentation = reader[@"atttypid"].ToInteger();
			var dataTypePrecision = reader[@"atttypmod"].ToNullableInteger();
			var dataTypeScale = reader[@"attlen"].ToNullableInteger();

			// Rows for tables that FetchTables did not register are skipped without adding a
			// column.
			if (!TryGetTable(schemaName, tableName, out currentTable, nameof(FetchTableColumns))) return;

            var tableColumn = currentTable.AddColumn(columnName);
            tableColumn.Comment = description;
            tableColumn.NotNull = !isNullable;
            tableColumn.DataType.ColumnType = MapColumnType(dataTypePackedRepresentation);
            // Interval columns are stored as VARCHAR with INTERVAL kept as the underlying type;
            // SqlExpressionColumnStringContent later reads that underlying type to cast the value
            // to text.
            if (tableColumn.DataType.ColumnType == ColumnType.INTERVAL)
            {
                tableColumn.DataType.ColumnType = ColumnType.VARCHAR;
                tableColumn.DataType.UnderlyingType = ColumnType.INTERVAL;
            }
			// A null type modifier or length becomes -1 rather than 0. For example, a column with
			// no atttypmod gets Precision -1.
			tableColumn.DataType.Precision = dataTypePrecision ?? -1;
			tableColumn.DataType.Scale = dataTypeScale ?? -1;

            // get base table column's default value
			tableColumn.Default = Engine.ParseDefaultValue(defaultValue, tableColumn.DataType.ColumnType);
		    });
	}

	/// <summary>
	/// Ids that are not listed map to Unknown. Several ids share one target: 18 and 1042 both give
	/// CHAR, and 2652 and 2654 both give JSON.
	/// </summary>
	internal static ColumnType MapColumnType(int typeId) => typeId switch
		{
		16 => ColumnType.BOOLEAN,
		2500 => ColumnType.I1,
		21 => ColumnType.I2,
		23 => ColumnType.I4,
		20 => ColumnType.I8,
		700 => ColumnType.FLOAT,
		701 => ColumnType.DOUBLE,
		1700 => ColumnType.DECIMAL,
		18 => ColumnType.CHAR,
		1042 => ColumnType.CHAR,
		1043 => ColumnType.VARCHAR,
		2522 => ColumnType.NCHAR,
		2530 => ColumnType.NVARCHAR,
		1082 => ColumnType.DATE,
		1083 => ColumnType.TIME,
		1184 => ColumnType.DATETIME,
		1266 => ColumnType.TIMESTAMP_WITH_TZ,
		1186 => ColumnType.INTERVAL,
		2552 => ColumnType.GEOMETRY,
		2568 => ColumnType.VARBINARY,
		2652 => ColumnType.JSON,
		2653 => ColumnType.JSONB,
		2654 => ColumnType.JSON,
		_ => ColumnType.Unknown,
		};
    #endregion

    #region Netezza-Only:  Indexes

    public override void FetchAllIndexesAtOnce()
	{
		// Indexes on every table are cleared first because the unfiltered query rebuilds them all
		// in one pass.
		Tables.ForEach(a => a.ClearIndexes());

		FetchTableIndexes();
	}

    public override void FetchSingleTableIndexes(Table table)
	{
		table.ClearIndexes();

		FetchTableIndexes(table.Name);
	}

	void FetchTableIndexes(QualifiedName tableNameFilter = null)
	{
		// Rows are ordered by index name and then by column number, so each index's columns arrive
		// together and in key order.
		string sql = $@"
			select 
                {Q(DatabaseName)},
				{Q(SchemaName)},
				{Q(TableName)},
				indexrelname,
				index_num,
				column_name,
				index_type
			from {IndexInfoName}
			where {SchemaSystemFilter(SchemaName)}
			{GetTableFilterSql(tableNameFilter, TableName, SchemaName)}
			order by indexrelname, index_num
		";

		Index currentIndex = null;

		ProcessRecordsSafe(sql, i =>
			{
			var schemaName = (string)i[SchemaName];
			var tableName = (string)i[TableName];
			var indexName = (string)i[@"indexrelname"];
			int indexColumnNumber = i[@"index_num"].ToInteger();	//https://www.postgresql.org/docs/9.3/catalog-pg-attribute.html
            var indexColumnName = (string)i[@"column_name"];
            var indexType = (string)i[@"index_type"];

			// Column number 1 starts a new index on the matching table, and later rows add their
			// column to the index held in currentIndex.
			if (indexColumnNumber == 1)      //this is the first column of the index
				{
				if (!TryGetTable(schemaName, tableName, out Table currentTable, nameof(FetchTableIndexes))) return;

				// An index type of 'p' makes the index Unique, and every other type makes it
				// NonUnique.
				var iTyp = indexType.EqualsSimple('p') ? IndexType.Unique : IndexType.NonUnique;
				currentIndex = currentTable.AddIndex(indexName, iTyp);

				}
			currentIndex.AddColumn(indexColumnName);
			});
	}

	public override TableIndexInfo[] FetchAllIndexes()
	{
		// Clearing the shared IndexInfos list first makes the returned array reflect only this
		// query.
		IndexInfos.Clear();

		var sql = $@"
			select 
                {Q(DatabaseName)},
				{Q(SchemaName)},
				{Q(TableName)},
				indexrelname
			from {IndexInfoName}
			where {SchemaSystemFilter(SchemaName)}
			order by indexrelname, index_num
		";

		ProcessRecordsSafe(sql, reader =>
			{
			var schemaName = (string)reader[SchemaName];
			var tableName = (string)reader[TableName];
			var indexName = (string)reader[@"indexrelname"];
			var indexInfo = new TableIndexInfo
				{
				IndexName = indexName,
				TableName = new QualifiedName(schemaName, tableName)
				};
			IndexInfos.Add(indexInfo);
			});

		return IndexInfos.ToArray();
	}

    #endregion

    #region Netezza-Only:  Constraints

    public override void FetchSingleTableConstraints(Table table)
	{
		table.ClearConstraints();
		FetchConstraints(table.Name);
	}

	public override void FetchAllConstraintsAtOnce()

	{
		Tables.ForEach(table => { table.ClearConstraints(); });

		FetchConstraints();
	}

	public void FetchConstraints(QualifiedName tableNameFilter = null)
	{
		// No ORDER BY is given, so grouping relies on the row with key_seq 1 coming before the
		// other rows of its constraint.
		string sql = $@"
			select 
                {Q(DatabaseName)},
				{Q(SchemaName)},
				{Q(TableName)},
				constraint_name,
				key_seq,
				column_name,
				update_action,
				referenced_database_name,
				referenced_schema_name,
				referenced_table_name,
				referenced_column_name,
				delete_action
			from {ConstraintInformationFunction} 
			where {SchemaSystemFilter(SchemaName)}
			{GetTableFilterSql(tableNameFilter, TableName, SchemaName)}
		";

		Table currentTable = null;
        Constraint currentConstraint = null;

		ProcessRecordsSafe(sql, reader =>
			{
			var schemaName = (string)reader[SchemaName];
			var tableName = (string)reader[TableName];
			var name = (string)reader[@"constraint_name"];
			int ordinalPosition = reader[@"key_seq"].ToInteger();
			var columnName = (string)reader[@"column_name"];

			var refSchemaName = (string)reader[@"referenced_schema_name"];
			var refTableName = (string)reader[@"referenced_table_name"];
			var refColumnName = (string)reader[@"referenced_column_name"];
			var updateAction = (string)reader[@"update_action"];
			var deleteAction = (string)reader[@"delete_action"];

			// The row with key_seq 1 creates the constraint and takes its actions and referenced
			// table from that row. Later rows only add column pairs to currentConstraint.
			if (ordinalPosition == 1)
				{
				if (!TryGetTable(schemaName, tableName, out currentTable, nameof(FetchConstraints))) return;

				currentConstraint = currentTable.AddConstraint(name);
				// Every constraint read here is typed as a foreign key, whatever its source row
				// holds.
				currentConstraint.Type = ConstraintType.ForeignKey;
                currentConstraint.UpdateAction = Constraint.ParseForeignKeyAction(updateAction);
				currentConstraint.DeleteAction = Constraint.ParseForeignKeyAction(deleteAction);
				currentConstraint.ForeignTableName = new QualifiedName(refSchemaName, refTableName);
				}
			currentConstraint.AddFkColumn(columnName, refColumnName);

			});
	}

	public override TableFkInfo[] FetchAllForeignKeys()
	{
		// FkInfos is cleared first so the returned array holds only this query's rows. Each row
		// becomes one entry through AddFkInfo.
		FkInfos.Clear();

		var sql = $@"
			select 
                {Q(DatabaseName)},
				{Q(SchemaName)},
				{Q(TableName)},
				constraint_name,
				referenced_database_name,
				referenced_schema_name,
				referenced_table_name
			from {ConstraintInformationFunction} 
			where {SchemaSystemFilter(SchemaName)} and constraint_type = 'FOREIGN KEY'
		";

		ProcessRecordsSafe(sql, AddFkInfo);

		return FkInfos.ToArray();
	}

	/// <summary>
	/// Builds one TableFkInfo from the owning table, the constraint name and the referenced table;
	/// referenced column names are not read here.
	/// </summary>
	void AddFkInfo(IDataRecord reader)
	{
        var schemaName = (string)reader[SchemaName];
		var tableName = (string)reader[TableName];
		var constraintName = (string)reader[@"constraint_name"];
		var refSchemaName = (string)reader[@"referenced_schema_name"];
		var refTableName = (string)reader[@"referenced_table_name"];

		var fkInfo = new TableFkInfo
			{
			TableName = new QualifiedName(schemaName, tableName),
			ConstraintName = new QualifiedName(constraintName, false),
			ForeignTableName = new QualifiedName(refSchemaName, refTableName)
			};
		FkInfos.Add(fkInfo);
	}

    #endregion

    #region Value Translation and Value Target

    public override object GetValueTarget(object data, ColumnType columnType, bool notNull, int? precision = null)
	{
		// Non-null values of a text type become strings. The multi-byte check comes first, so a
		// 20,000-character value is cut to 16,000 for a multi-byte type but passes unchanged for a
		// single-byte type. A 70,000-character single-byte value is cut to 64,000. Null stays
		// null.
		if (columnType.IsText())
			{
			var val = data?.ToString();
			if (val != null)
				{
				val = val.Length switch
					{
					> 16_000 when columnType.IsTextMultiByte() => val[..16_000],
					> 64_000 => val[..64_000],
						_ => val
					};
				}
			return val;
			}

		// Byte arrays longer than 64,000 are replaced by a new array of the first 64,000 bytes;
		// all other values are returned as they are.
		if (columnType.IsBinaryOrBlob() && data is byte[] val2 && val2.Length > 64_000)
			{
			return val2[..64_000];
			}

		return data;
		}

	#endregion

	#region SQL Generation

	public override string SqlExpressionColumnStringContent(string columnName, ColumnDataType columnDataType, bool targetNotNull, bool collate = false)
	{
		var names = base.SqlExpressionColumnStringContent(columnName, columnDataType, targetNotNull, collate);
		// The switch keys on UnderlyingType, so interval columns reported as VARCHAR still get the
		// cast to text, and JSON and JSONB columns get the same treatment.
		return columnDataType.UnderlyingType switch
			{
			ColumnType.JSON => @"cast(" + names + @" as varchar(max64000))" + names,
			ColumnType.JSONB => @"cast(" + names + @" as varchar(max64000))" + names,
            ColumnType.INTERVAL => @"cast(" + names + @" as varchar(64000))" + names,
			_ => names,
			};
	}

	#endregion
}
