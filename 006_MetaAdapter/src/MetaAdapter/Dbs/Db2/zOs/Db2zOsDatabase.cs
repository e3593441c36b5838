/*
 * Reads DB2 for z/OS catalog metadata: schemas, tables, approximate sizes, columns with defaults,
 * indexes, constraints, foreign keys and the version. Each query is built from resolved SQL
 * fragments and handed to shared fetch helpers in Db2Database. Creator registers the database and
 * column factories for EngineType.DB2zOS, so it must run before those factories are used. The
 * per-table and all-at-once entry points each lead into a single method. That method clears cached
 * entries for the optional table filter, builds the filtered query and reads the rows.
 */
using System.Data;
using Meta;
using Meta.Model;
using Meta.Extensions;
using Meta.Interfaces;

namespace MetaAdapter.Dbs.Db2.zOs;

public class Db2zOsDatabase : Db2Database
{
	/// <summary>
	/// Assigning through the indexers replaces any factory already registered for DB2zOS.
	/// </summary>
	public static void Creator()
	{
		IDatabase.creators[EngineType.DB2zOS] = 
			info => new Db2zOsDatabase(info);
			
		TableColumn.Creator[EngineType.DB2zOS] =
			(engine, colName) => new Db2zOsColumn(colName, engine);
	}

	public Db2zOsDatabase(ConnInfo info)
		: base(info, new Db2zOsServer(info))
	{
		// The view clause is computed once from Info.IncludeViews. FetchTables and the size query
		// both reuse this cached text.
		_viewClause = ViewClauseRaw(Info.IncludeViews);
	}

	public override IdentifierComparisonMode NameComparisonMode => IdentifierComparisonMode.UppercasedInsensitive;
	public override LoadMode OptimalLoadMode(IEnumerable<ColumnDataType> dataTypes) => LoadMode.SingleRowVarBinding;

	public override void Connect()
    {
        base.Connect();
        // The version is read right after the base connection opens, so ParentServer version
        // values exist only after Connect.
        FetchVersion();
    }

	public override void FetchSchemas()
	{
		FetchSchemas(StringResolver.GetString(1332239828));
		// The default schema is set up only after the schema list has been fetched.
		SetupDefaultSchema();
	}

	public override Table NewTable(QualifiedName name) => new Db2zOsTable(name, this);

	private string _viewClause;
	
	/// <summary>
	/// The middle fragment is added only when includeViews is true, because a null operand adds
	/// nothing to string concatenation.
	/// </summary>
	private static string ViewClauseRaw(bool includeViews) => 
		StringResolver.GetString(1332224600) +
		(includeViews ? StringResolver.GetString(1332233479) : null) + 
		StringResolver.GetString(1332224609);
	
	/// <summary>
	/// Wraps the given column expression between two fixed fragments. Every catalog query here
	/// applies it to its table-name column.
	/// </summary>
	private static string FormatsOnlyTable(string statement) => 
		StringResolver.GetString(1332233519) + statement + StringResolver.GetString(1332224538);

	public override void FetchTables(bool includeViews)
	{
		string sql =
			StringResolver.GetString(1332224545) + _viewClause +
			StringResolver.GetString(1332232942);

		FetchTables(sql, true);
	}

	public override Task<(bool Success, TableSizeInformation[] Sizes)> GetApproximateTableSizesAsync(
		QualifiedName[] tableNames = null)
	{
		// The table filter built from tableNames sits between the view clause and the closing
		// fragment appended below.
		string sql =
			StringResolver.GetString(1332224847) + _viewClause +
			StringResolver.GetString(1332245729) +
			GetTableFilterSql(
                tableNames, 
                StringResolver.GetString(1332224907),
                StringResolver.GetString(1332224920));

        sql += StringResolver.GetString(1332232942);

        return GetApproximateTableSizesAsync(sql, false);
	}

	/// <summary>
	/// The all-at-once path passes no filter, while the single-table path passes that table's name.
	/// </summary>
	public override void FetchAllTableColumnsAtOnce() => FetchTableColumns();

	public override void FetchSingleTableColumns(Table table, bool includeViews) => FetchTableColumns(table.Name);

	public virtual void FetchTableColumns(QualifiedName tableNameFilter = null)
	{
		// Existing columns for the filter are cleared before reading, so the result holds only
		// what this query returns.
		ColumnsClear(tableNameFilter);

		string sql =
			StringResolver.GetString(1332224936) + FormatsOnlyTable(StringResolver.GetString(1332224341)) +
			StringResolver.GetString(1332245729) +
			TableFilter(tableNameFilter, StringResolver.GetString(1332224341), StringResolver.GetString(1332224359)) +
			StringResolver.GetString(1332235238);

		Table r = null;

		// Every ordinal starts at -1 and is filled in by MapColumnOrdinals. ReadColumnRecord
		// depends on that mapping having run before any row is read.
		int	ordName = -1, ordSchema = -1, ordColName = -1, ordIsNull = -1, ordTypeName = -1, ordLength = -1, 
			ordScale = -1, ordDefaultCode = -1, ordDefault = -1, ordComment = -1;

		void MapColumnOrdinals(IDataReader rdr)
		{
			ordName = rdr.GetOrdinal(StringResolver.GetString(1332328389));
			ordSchema = rdr.GetOrdinal(StringResolver.GetString(1332328400));
			ordColName = rdr.GetOrdinal(StringResolver.GetString(1332327424));
			ordComment = rdr.GetOrdinal(StringResolver.GetString(1332232480));
			ordIsNull = rdr.GetOrdinal(StringResolver.GetString(1332232540));
			ordTypeName = rdr.GetOrdinal(StringResolver.GetString(1332232558));
			ordLength = rdr.GetOrdinal(StringResolver.GetString(1332232574));
			ordScale = rdr.GetOrdinal(StringResolver.GetString(1332232459));
			ordDefaultCode = rdr.GetOrdinal(StringResolver.GetString(1332239817));
			ordDefault = rdr.GetOrdinal(StringResolver.GetString(1332232468));
		}

		void ReadColumnRecord(IDataRecord dataRec)
		{
			// Table and schema names are trimmed before building the QualifiedName, while the
			// column name is kept exactly as returned.
			string name = dataRec[ordName].ToString().Trim(),
				schema = dataRec[ordSchema].ToString().Trim(),
				colName = dataRec[ordColName].ToString();

			var qn = new QualifiedName(name, schema);

			// r is passed by reference so the current table reader carries over from row to row. A
			// row for which SetTableForFetch returns false adds no column.
			if (SetTableForFetch(qn, ref r, StringResolver.GetString(1332246141)))
			{
				var typedCol = (Db2Column)r.AddColumn(colName);
				ApplyColumnDetails(dataRec, typedCol);
			}
		}

		void ApplyColumnDetails(IDataRecord rec, TableColumn c)
		{
			var isNull = rec[ordIsNull].ToString();
			var typeName = rec[ordTypeName].ToString().Trim();
			var length = rec[ordLength].ToInteger();
			var scale = rec[ordScale].ToInteger();
			var defCode = rec[ordDefaultCode].ToString();
			var defaultText = rec[ordDefault].ToNullableString();
			var comment = rec[ordComment].ToNullableString();

			// The catalog length and scale are assigned after ParseTypeName, so they override any
			// precision or scale that parsing set.
			c.ParseTypeName(typeName);
			c.DataType.Precision = length;
			c.DataType.Scale = scale;
			// NotNull is true only when the nullability value matches one resolved marker.
			c.NotNull = isNull.EqualsSimple(StringResolver.GetString(1332325521));
			c.Comment = comment;

			var def = new DefaultValue((IUnderstandsDefaultValue)Engine);

			// Only a single-character default code can produce a default. Longer or empty codes,
			// and unlisted characters, leave c.Default unchanged.
			if (defCode != null)
			{
				switch (defCode.Length)
				{
					case 1:
						switch (defCode[0])
						{
							// A digit code from 1 to 9 sends the stored default text to the
							// engine's parser for the column's type.
							case >= '1' and <= '9':
								c.Default = Engine.ParseDefaultValue(defaultText, c.DataType.ColumnType);
								return;

							case 'U': 
								def.Type = DefaultValueType.User;
								c.Default = def;
								return; 

							// A 'Y' code yields an implicit default only for NOT NULL columns; a
							// nullable column with 'Y' gets none. The implicit default depends on
							// the type: DATE gives the current date, TIME the current time,
							// TIMESTAMP the UTC current date-time, and TIMESTAMP_WITH_TZ the local
							// current date-time.
							case 'Y' when c.NotNull: 

								switch (c.DataType.ColumnType)
								{
									case ColumnType.DATE: 
										def.Type = DefaultValueType.CurrentDate;
										c.Default = def;
										return;
										
									case ColumnType.TIME:
										def.Type = DefaultValueType.CurrentTime;
										c.Default = def;
										return;
										
									case ColumnType.TIMESTAMP:
										def.Type = DefaultValueType.CurrentDateTimeUtc;
										c.Default = def;
										return;
										
									case ColumnType.TIMESTAMP_WITH_TZ:
										def.Type = DefaultValueType.CurrentDateTime;
										c.Default = def;
										return;
										
									default:
										// Numeric columns get a fixed resolved literal and text
										// columns get an empty literal. Any other type falls
										// through with no default.
										if (c.DataType.ColumnType.IsNumber())
										{
											def.LiteralString = StringResolver.GetString(1332344382);
											c.Default = def;
                                            return;
										}
										
										if (c.DataType.ColumnType.IsText())
										{
											def.LiteralString = string.Empty;
											c.Default = def;
                                            return;
										}

										break;
                                }

								break;
						}

						break;
				}
			}
		}

		// The nested functions share the ordinals and r through closure, and ProcessRecordsSafe
		// receives both the ordinal mapper and the row reader.
		ProcessRecordsSafe(sql, ReadColumnRecord, MapColumnOrdinals);
	}

	public override void FetchSingleTableIndexes(Table table) => FetchIndexes(table.Name);

	public override void FetchAllIndexesAtOnce() => FetchIndexes();

	public void FetchIndexes(QualifiedName tableNameFilter = null)
	{
		// Indexes follow the same clear-then-query pattern as columns, using the index catalog
		// fragments.
		IndexesClear(tableNameFilter);

		string sql =
			StringResolver.GetString(1332224374) + FormatsOnlyTable(StringResolver.GetString(1332225572)) +
			StringResolver.GetString(1332245729) +
			TableFilter(tableNameFilter, StringResolver.GetString(1332225572), StringResolver.GetString(1332225590)) +
			StringResolver.GetString(1332234654);

		FetchIndexes(sql);
	}

	/// <summary>
	/// Returns index info for every table without clearing any cached indexes.
	/// </summary>
	public override TableIndexInfo[] FetchAllIndexes()
	{
		string sql =
			StringResolver.GetString(1332225733) + FormatsOnlyTable(StringResolver.GetString(1332225572)) +
			StringResolver.GetString(1332236018);

		return FetchAllIndexes(sql);
	}

	public override void FetchSingleTableConstraints(Table table) => FetchConstraints(table.Name);

	public override void FetchAllConstraintsAtOnce() => FetchConstraints();

	public void FetchConstraints(QualifiedName tableNameFilter = null)
	{
		// Constraints follow the same clear-then-query pattern, using the constraint catalog
		// fragments.
		ConstraintsClear(tableNameFilter);

		string sql =
			StringResolver.GetString(1332225874) + FormatsOnlyTable(StringResolver.GetString(1332225194)) +
			StringResolver.GetString(1332245729) +
			TableFilter(tableNameFilter, StringResolver.GetString(1332225194), StringResolver.GetString(1332225210)) +
			StringResolver.GetString(1332235415);

		FetchConstraints(sql);
	}

	public override TableFkInfo[] FetchAllForeignKeys()
	{
		// Returns foreign keys for every table without a filter and without clearing cached
		// constraints.
		string sql =
			StringResolver.GetString(1332225353) + FormatsOnlyTable(StringResolver.GetString(1332225194)) +
			StringResolver.GetString(1332236884);

		return FetchAllForeignKeys(sql);
	}

	void FetchVersion()
	{
		// Only the value of the result tuple is used, and a null value leaves product null.
		string product = ExecuteScalarSafe(StringResolver.GetString(1332225433)).Item2.ToNullableString();

		// NativeVersion keeps the raw product string, while Version receives the reshaped one.
		ParentServer.NativeVersion = product;

		// Drops the first three characters when the string is longer than three. For example,
		// "ABC12015" becomes "12015", and the next step turns it into "12", a resolved separator,
		// then "015".
		product = product?.Length > 3 ? product.Substring(3) : product;

		product = product.InsertSimple(2, StringResolver.GetString(1332342697));

		ParentServer.Version = product;
	}
}
