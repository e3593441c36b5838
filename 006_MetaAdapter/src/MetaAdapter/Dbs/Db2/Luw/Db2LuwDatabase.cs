/*
 * Reads the Db2 LUW catalog views (SYSCAT.TABLES, COLUMNS, INDEXES, TABCONST, REFERENCES,
 * DATAPARTITIONS) into the shared table model, and answers engine-specific questions such as load
 * mode, row counts and range-partitioning DDL. Connect opens the base connection first and then
 * queries the instance service level to fill the parent server's version fields. A schema and type
 * filter is built once in the constructor and embedded in the table, size and column queries, so
 * they all see the same set of tables. The column, index, constraint and partitioning readers
 * first clear the model for the whole database or for one table. They then stream rows ordered by
 * schema and table, so each table's rows arrive together. Creator must run before the generic
 * factories can build this engine's databases and columns.
 */
#region

using System;
using System.Collections.Frozen;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Threading.Tasks;
using IBM.Data.Db2;
using Meta;
using Meta.Extensions;
using Meta.Interfaces;
using Meta.Model;
using Meta.Partitioning;
using Meta.Partitioning.Descriptors;
using Meta.Writer;
using Util;
using Util.Extensions;

#endregion

namespace MetaAdapter.Dbs.Db2.Luw;

/// <summary>
/// Represents a Db2LUW database that can be interacted within the context of a <see cref="Db2LuwDatabase"/> <see cref="Adapter"/>.
/// </summary>
public class Db2LuwDatabase : Db2Database
{
	/// <summary>
	/// When no server is passed, a new Db2LuwServer is built from the same ConnInfo, so the
	/// database and its server share one connection description.
	/// </summary>
	public Db2LuwDatabase(ConnInfo info, Db2LuwServer server = null) : base(info, server ?? new Db2LuwServer(info))
	{
		// The filter string is fixed here from Info.IncludeViews; because the field is readonly,
		// changing that flag later has no effect on this instance's queries.
		tableFilter = JoinMetadataSchemaFilter();
	}

	/// <summary>
	/// Registers creator methods to initialize Db2LuW connections.
	/// </summary>
	public static void Creator()
	{
		// Both factories are keyed by EngineType.DB2Luw; calling Creator again simply overwrites
		// the same entries.
		IDatabase.creators[EngineType.DB2Luw] = info => new Db2LuwDatabase(info);
		TableColumn.Creator[EngineType.DB2Luw] = (engine, name) => new Db2LuwColumn(name, engine);
	}

	/// <inheritdoc />
	public override bool SupportsPartitions => true;

	/// <summary>
	/// Indicates whether metadata including tables, indexes, constraints, and routines can be fetched using a single SQL statement.
	/// </summary>
	public override bool CanReadAllMetadataAtOnce => true;

	/// <summary>
	/// Column types whose presence forces row-by-row loading instead of bulk loading.
	/// </summary>
	private static readonly FrozenSet<ColumnType> textColumnTypes = (new[]
		{ ColumnType.TEXT, ColumnType.NTEXT }).ToFrozenSet();

	/// <inheritdoc />
	public override LoadMode OptimalLoadMode(IEnumerable<ColumnDataType> dataTypes)
	{
		// Example: columns of types INT and TEXT give SingleRowVarBinding, while INT and VARCHAR
		// give Bulk; an empty sequence also gives Bulk.
		return dataTypes.Any(dt => textColumnTypes.Contains(dt.ColumnType))
			? LoadMode.SingleRowVarBinding
			: LoadMode.Bulk;
	}

	/// <inheritdoc />
	public DB2Connection NativeConnection => (DB2Connection)ParentServer.Connection.DbConnection;

	/// <inheritdoc />
	public override void Connect()
	{
		// The order matters: EstablishSession runs a query, so the base connection must already be
		// open.
		base.Connect();
		EstablishSession();
	}

	/// <inheritdoc />
	public override void FetchSchemas()
	{
		// The session's CURRENT_SCHEMA is read through the shared reader, and then
		// SetupDefaultSchema runs on the loaded schemas.
		FetchSchemas("SELECT CURRENT_SCHEMA");
		SetupDefaultSchema();
	}

	/// <inheritdoc />
	public override Table NewTable(QualifiedName name)
	{
		return new Db2LuwTable(name, this);
	}

	private readonly string tableFilter;

	/// <summary>
	/// The filter drops schemas starting with SYS and keeps TYPE 'T', plus 'V' when views are
	/// included. Concatenating the null branch adds nothing in C#. For example, with views it reads
	/// "TABSCHEMA NOT LIKE 'SYS%' AND (TYPE = 'T' OR TYPE = 'V') AND TYPE &lt;&gt; 'A' AND ...".
	/// </summary>
	private string JoinMetadataSchemaFilter()
	{
		return "TABSCHEMA NOT LIKE 'SYS%' AND (TYPE = 'T'" + (Info.IncludeViews ? " OR TYPE = 'V'" : null) +
		       ") AND TYPE <> 'A' AND " + SchemaSystemFilter("TABSCHEMA");
	}

	/// <summary>
	/// The parentheses let the fragment be ANDed safely; for example, "I.TABSCHEMA" gives
	/// "(I.TABSCHEMA NOT LIKE 'SYS%')".
	/// </summary>
	private static string SystemSchemaFilter(string schemaColumn)
	{
		return "(" + schemaColumn + " NOT LIKE 'SYS%')";
	}

	/// <inheritdoc />
	public override void FetchTables(bool includeViews)
	{
		// The catalog column is always a typed null, and the aliases give the rows the TABLE_CAT,
		// TABLE_SCHEM and TABLE_NAME names that the shared FetchTables overload receives.
		string sql = "SELECT CAST(null AS VARCHAR(128)) AS TABLE_CAT, TABSCHEMA AS TABLE_SCHEM, TABNAME AS TABLE_NAME FROM SYSCAT.TABLES WHERE " + tableFilter + "\nORDER BY TABSCHEMA, TABNAME";
		FetchTables(sql, true);
		// SetupDefaultSchema runs again once the tables are loaded, just as it does after
		// FetchSchemas.
		SetupDefaultSchema();
	}

	/// <summary>
	/// Asynchronously retrieves approximate size information for the specified tables.
	/// </summary>
	/// <param name="tableNames">An optional array of table names for which to retrieve size information. If null, size
	/// information will be retrieved for all tables.</param>
	/// <returns>A tuple containing a boolean value indicating whether the data retrieval was fully successful and an array
	/// of TableSizeInformation objects with the requested size information.</returns>
	public override async Task<(bool Success, TableSizeInformation[] Sizes)> GetApproximateTableSizesAsync(
		QualifiedName[] tableNames = null)
	{
		// The local function below appends each batch's rows to this list through the closure, so
		// every batch lands in one result.
		List<TableSizeInformation> ret = new List<TableSizeInformation>();

		try
		{
			if (tableNames?.Length > 0)
			{
				// Example: 250 names trigger two batches of 100 inside the loop, and the remaining
				// 50 are sent by the check after it.
				const int byQuery = 100;
				List<QualifiedName> subarray = new List<QualifiedName>(byQuery);

				// Break table names into chunks of 100 to avoid SQL Limit.
				foreach (QualifiedName tableName in tableNames)
				{
					subarray.Add(tableName);
					if (subarray.Count % byQuery == 0)
					{
						await FetchTableSizesBatch(subarray.ToArray());
						subarray.Clear();
					}
				}


				if (subarray.Count > 0)
					await FetchTableSizesBatch(subarray.ToArray());

				subarray = null; // GC.
			}
			else
			{
				await FetchTableSizesBatch();
			}
		}
		catch (Exception ex)
		{
			// Any exception is only logged; rows gathered by earlier batches are still returned,
			// and the flag returned below is true in every case.
			Util.Helper.DebugLog(ex);
		}

		return (true, ret.ToArray());

		async Task FetchTableSizesBatch(QualifiedName[] subarraynames = null)
		{
			// With no names, every table passing tableFilter is queried and the size columns come
			// from CURFETCHSIZE. With names, GetTableFilterSql adds a TABNAME/TABSCHEMA condition
			// and the sizes come from AVGROWSIZE.
			string sql = subarraynames == null
				? @"
	SELECT
		TABSCHEMA as table_schem,
		TABNAME as table_name,
		CAST('' AS VARCHAR(128)) as column_name,
		CURFETCHSIZE as data_length,
		CURFETCHSIZE as storage_length,
		CARD as record_count
	FROM SYSCAT.TABLES TB
	WHERE TYPE = 'T' AND TBSPACEID <> 1 AND " + tableFilter + @"
	ORDER BY TABSCHEMA, TABNAME
	"
				: $@"
	SELECT
		TABSCHEMA as table_schem,
		TABNAME as table_name,
		CAST('' AS VARCHAR(128)) as column_name,
		AVGROWSIZE as data_length, AVGROWSIZE as storage_length,
		CARD as record_count
	FROM SYSCAT.TABLES TB
	WHERE
		TYPE = 'T' AND TBSPACEID <> 1 AND {tableFilter} AND
		({GetTableFilterSql(subarraynames, "TABNAME", "TABSCHEMA")})
	ORDER BY TABSCHEMA, TABNAME
	";

			(bool, TableSizeInformation[]) ret2 = await GetApproximateTableSizesAsync(sql, false);
			// When the first query reports failure, a second AVGROWSIZE-based query with the name
			// condition is run, and its result is used whatever its flag says.
			if (!ret2.Item1)
			{
				sql = $@"
	SELECT
		TABSCHEMA as table_schem,
		TABNAME as table_name,
		CAST('' as VARCHAR(128)) as column_name,
		AVGROWSIZE AS DATA_LENGTH,
		AVGROWSIZE AS STORAGE_LENGTH,
		CARD AS record_count
	FROM SYSCAT.TABLES TB
	WHERE
		TYPE = 'T' AND TBSPACEID <> 1 AND {tableFilter} AND
		({GetTableFilterSql(subarraynames, "TABNAME", "TABSCHEMA")})
	ORDER BY TABSCHEMA, TABNAME
	";

				ret2 = await GetApproximateTableSizesAsync(sql, false);
			}

			// Results are appended in batch order, and within each batch they are ordered by
			// schema and table.
			ret.AddRange(ret2.Item2);
		}
	}

	/// <summary>
	/// Asynchronously retrieves the number of records in the specified table, optionally applying a WHERE filter.
	/// </summary>
	/// <param name="tableName">The fully qualified name of the table for which to retrieve the record count.</param>
	/// <param name="whereClause">An optional SQL WHERE clause to filter the records being counted. Do NOT include "WHERE" in the clause.</param>
	/// <param name="timeout">The time in seconds to wait for the operation to complete before timing out. The default is 30 seconds.</param>
	/// <returns>A long integer representing the number of records in the specified table that match the optional filter. Returns 0 if the count cannot be determined.</returns>
	public override async Task<long> GetTableRecordCountAsync(QualifiedName tableName, string whereClause = null,
		int timeout = 30)
	{
		// The WHERE keyword is added only when the clause has content. For example, "X > 5" yields
		// "SELECT CAST(COUNT(*) AS BIGINT) FROM <expanded name> WHERE X > 5".
		string filter = whereClause.HasContent() ? $" WHERE {whereClause}" : null;
		object ret = await ExecuteScalarAsync($"SELECT CAST(COUNT(*) AS BIGINT) FROM {Expanded(tableName)}{filter}",
			timeout);
		// A null or unconvertible scalar becomes 0, so callers cannot tell an empty table from a
		// failed count.
		return ret.ToNullableLong() ?? 0;
	}

	/// <inheritdoc />
	public override void FetchAllTableColumnsAtOnce()
	{
		FetchTableColumns();
	}

	/// <inheritdoc />
	public override void FetchSingleTableColumns(Table table, bool includeViews)
	{
		FetchTableColumns(table.Name);
	}

	/// <summary>
	/// Fetching all of the columns of a table with an optional filter of table name.
	/// Our method of reading columns from bulk is still necessary for this engine because this is how we read the table column comments.
	/// </summary>
	/// <param name="tableNameFilter">An optional filter to restrict the fetched results to only columns within the given table.</param>
	public virtual void FetchTableColumns(QualifiedName tableNameFilter = null)
	{
		// The existing columns are cleared first, so fetching again for the same table or database
		// does not duplicate them.
		ColumnsClear(tableNameFilter);

		// A catalog DEFAULT of 'I' is turned into NULL under the AUTO_INCREMENT alias. The EXISTS
		// subquery applies the same table filter as FetchTables, and ordering by COLNO keeps the
		// declared column order.
		string sql =
			$@"
SELECT C.TABSCHEMA, C.TABNAME,
	C.COLNAME, C.REMARKS COLUMN_COMMENT, C.NULLS, C.TYPENAME, C.LENGTH, C.SCALE, C.CODEPAGE,
	CASE WHEN C.DEFAULT = 'I' THEN NULL ELSE C.DEFAULT END AUTO_INCREMENT, C.IDENTITY
FROM SYSCAT.COLUMNS C
WHERE EXISTS (SELECT 1 FROM SYSCAT.TABLES T WHERE T.TABSCHEMA = C.TABSCHEMA AND T.TABNAME = C.TABNAME AND {tableFilter}
{TableFilter(tableNameFilter, "TABSCHEMA", "TABNAME")})
ORDER BY C.TABSCHEMA, C.TABNAME, C.COLNO";

		// The ordinals stay -1 until the second callback reads them from the reader; the row
		// callback relies on them having been set.
		int sTABSCHEMA = -1;
		int sTABNAME = -1;
		int sCOLNAME = -1;
		int sCOLUMN_COMMENT = -1;
		int sNULLS = -1;
		int sTYPENAME = -1;
		int sLENGTH = -1;
		int sSCALE = -1;
		int sAUTO_INCREMENT = -1;
		int sCODEPAGE = -1;
		int sIDENTITY = -1;

		// The table is cached across rows and updated by ref in SetTableForFetch; because rows are
		// ordered by schema and table, consecutive rows usually reuse it.
		Table table = null;

		ProcessRecordsSafe(sql, r =>
		{
			// Schema and table names are trimmed before lookup, while column names are kept
			// exactly as read.
			string schemaName = r[sTABSCHEMA].ToString().Trim();
			string tableName = r[sTABNAME].ToString().Trim();
			string columnName = r[sCOLNAME].ToString();

			// Initialize / Cache the Table
			QualifiedName tableName2 = new QualifiedName(schemaName, tableName);
			// A column is added only when SetTableForFetch reports a usable table; rows for other
			// tables are ignored.
			if (SetTableForFetch(tableName2, ref table, nameof(FetchTableColumns)))
			{
				Db2Column column = (Db2Column)table.AddColumn(columnName);
				ApplyColumnDetails(r, column);
			}
		}, r =>
		{
			sTABSCHEMA = r.GetOrdinal("TABSCHEMA");
			sTABNAME = r.GetOrdinal("TABNAME");
			sCOLNAME = r.GetOrdinal("COLNAME");
			sCOLUMN_COMMENT = r.GetOrdinal("COLUMN_COMMENT");
			sNULLS = r.GetOrdinal("NULLS");
			sTYPENAME = r.GetOrdinal("TYPENAME");
			sLENGTH = r.GetOrdinal("LENGTH");
			sSCALE = r.GetOrdinal("SCALE");
			sAUTO_INCREMENT = r.GetOrdinal("AUTO_INCREMENT");
			sCODEPAGE = r.GetOrdinal("CODEPAGE");
			sIDENTITY = r.GetOrdinal("IDENTITY");
		});

		void ApplyColumnDetails(IDataRecord r, TableColumn column)
		{
			string nulls = r[sNULLS].ToString();
			string typeName = r[sTYPENAME].ToString();
			int length = r[sLENGTH].ToInteger();
			int scale = r[sSCALE].ToInteger();
			string defaultValue = r[sAUTO_INCREMENT].ToNullableString();
			string comment = r[sCOLUMN_COMMENT].ToNullableString();
			int codePage = r[sCODEPAGE].ToInteger();
			string identity = r[sIDENTITY].ToString();

			// The type is parsed first so that ColumnType exists for the code-page check and for
			// default parsing below.
			column.ParseTypeName(typeName);

			// Code page 0 marks character data stored without a code page, so such text columns
			// are mapped to BINARY; for example, a CHAR column with code page 0 becomes BINARY.
			if (codePage == 0 && column.DataType.ColumnType.IsText())
			{
				column.DataType.ColumnType = ColumnType.BINARY;
			}

			// Set the Metadata which greatly helps builds.
			column.DataType.Precision = length;
			column.DataType.Scale = scale;
			// NULLS 'N' means not nullable, and IDENTITY 'Y' marks an incrementing column; the
			// comparison uses EqualsSimple.
			column.NotNull = nulls.EqualsSimple("N");
			column.Incrementing = identity.EqualsSimple("Y");
			column.Comment = comment;
			// The default is parsed against the type after any BINARY remapping, so this line must
			// stay after the code-page check.
			column.Default = Engine.ParseDefaultValue(defaultValue, column.DataType.ColumnType);
		}
	}

	/// <inheritdoc />
	public override async Task FetchPartitioning(QualifiedName tableNameFilter = null)
	{
		// Without a filter every table's partitioning is reset; with a filter only that table's,
		// and only if it is found.
		if (tableNameFilter == null)
		{
			// Unset all partitioning information.
			Tables.ForEach(t => t.PartitioningClear());
		}
		else
		{
			// Unset partitioning information.
			Table filteredTable = FindTable(tableNameFilter);
			filteredTable?.PartitioningClear();
		}

		// "WHERE 1 = 1" gives TableFilter's fragment something to attach to. Ordering by SEQNO
		// means each table's partitions arrive in sequence, with SEQNO 0 starting a new table.
		string sql = $@"
SELECT P.TABSCHEMA, P.TABNAME, V.DATAPARTITIONEXPRESSION AS COLNAME, P.SEQNO, P.LOWINCLUSIVE, P.LOWVALUE, P.HIGHINCLUSIVE, P.HIGHVALUE
FROM SYSCAT.DATAPARTITIONS P
LEFT JOIN SYSCAT.DATAPARTITIONEXPRESSION V ON P.TABSCHEMA = V.TABSCHEMA AND P.TABNAME = V.TABNAME
WHERE 1 = 1 {TableFilter(tableNameFilter, "P.TABSCHEMA", "P.TABNAME")}
ORDER BY P.TABSCHEMA, P.TABNAME, P.SEQNO";

		int sTABSCHEMA = -1;
		int sTABNAME = -1;
		int sCOLNAME = -1;
		int sSEQNO = -1;
		int sLOWVALUE = -1;
		int sLOWINCLUSIVE = -1;
		int sHIGHVALUE = -1;
		int sHIGHINCLUSIVE = -1;

		Table table = null;

		// This per-table state is shared across rows: the descriptor, the boundary lists and the
		// DDL text being built. Conclude flushes it into the table.
		IPartitioningDescriptor part = null;
		List<DateTime> Dates = new List<DateTime>(8);
		List<long> Integrals = new List<long>(8);
		List<string> Strings = new List<string>(8);
		StringBuilder prostgresPartDescriptor = new StringBuilder(1024);

		// Conclude copies the boundary list that matches the descriptor type, closes the DDL with
		// ')' and attaches the partitioning. Exceptions are logged, so a failure on one table does
		// not stop the others.
		void Conclude()
		{
			try
			{
				if (table != null && part != null)
				{
					switch (part)
					{
						case DatePartitioning descriptor:
							descriptor.Boundaries = Dates.ToArray();
							break;
						case ExplicitIntegralPartitioning partition2:
							partition2.Boundaries = Integrals.ToArray();
							break;
						case ExplicitStringPartitioning partitioning:
							partitioning.Boundaries = Strings.ToArray();
							break;
					}

					prostgresPartDescriptor.Append(')');
					part.Definition = prostgresPartDescriptor.ToString();
					table.Partitioning = new Meta.Model.Partitioning(part);
				}
			}
			catch (Exception ex)
			{
				Util.Helper.DebugLog(ex);
			}
		}

		await ProcessRecordsSafeAsync(sql, r =>
			{
				string schemaName = r[sTABSCHEMA].ToString();
				string tableName = r[sTABNAME].ToString();
				string keyColumnNames = r[sCOLNAME].ToString();
				int native_index = r[sSEQNO].ToInteger();
				string lowValue = r[sLOWVALUE].ToString();
				string highValue = r[sHIGHVALUE].ToString();
				string lower_inclusive = r[sLOWINCLUSIVE].ToString();
				string higher_inclusive = r[sHIGHINCLUSIVE].ToString();

				// SEQNO 0 marks the first partition of a new table: the previous table is flushed
				// and all state is reset before this row is used.
				if (native_index == 0)
				{
					Conclude();

					part = null;

					Dates.Clear();
					Integrals.Clear();
					Strings.Clear();
					prostgresPartDescriptor.Clear();
					// An unknown table or column returns with part left null, so the remaining
					// rows of that table are skipped by the null check below.
					if (!TryGetTable(schemaName, tableName, out table, nameof(FetchPartitioning)))
						return;

					if (!TryGetColumn(table, keyColumnNames, out TableColumn mycol))
						return;

					// Datetime
					if (mycol.DataType.ColumnType.IsDateTime())
					{
						SimpleDataType dataType = new SimpleDataType(new ColumnDataType(EngineType.DB2Luw, mycol.DataType.ColumnType));
						part = new DatePartitioning(keyColumnNames, dataType) { IsRight = true };
					}
					// Integral
					else if (mycol.DataType.ColumnType.IsNumber())
					{
						part = new ExplicitIntegralPartitioning(keyColumnNames) { IsRight = true };
					}

					// The DDL text opens with the range key and a MINVALUE start, and each
					// partition row then appends one FROM ... TO line.
					prostgresPartDescriptor.AppendLine(
						$"PARTITION BY RANGE ({keyColumnNames})\n(\nSTARTING FROM (MINVALUE) INCLUSIVE");
				}

				if (part == null)
					return;

				// Every range except the first is prefixed with a comma.
				string extraComma = native_index > 0 ? "," : null;

				// Output
				switch (part.Type)
				{
					case PartitioningType.Date:
						// Quotes are trimmed before parsing. A low value is added only when it
						// differs from the last boundary, so ranges [A,B] and [B,C] produce the
						// boundaries A, B, C.
						DateTime lowValue2 = lowValue.Trim('\'').ToDateTime();
						DateTime highValue2 = highValue.Trim('\'').ToDateTime();
						if (Dates.LastOrDefault() != lowValue2)
							Dates.Add(lowValue2);
						Dates.Add(highValue2);

						break;
					case PartitioningType.ExplicitNumeric:
						long lowValue3 = lowValue.ToLong();
						long highValue3 = highValue.ToLong();

						if (Integrals.LastOrDefault() != lowValue3)
							Integrals.Add(lowValue3);
						Integrals.Add(highValue3);
						break;
					case PartitioningType.ExplicitString:
						if (Strings.LastOrDefault() != lowValue)
							Strings.Add(lowValue);
						Strings.Add(highValue);

						break;
				}

				// Each bound gets " INCLUSIVE" only when its flag is 'Y'; for example, this can
				// produce ",FROM ('100') INCLUSIVE TO ('200')".
				string inclusiveStringLower = lower_inclusive.EqualsSimple("Y") ? " INCLUSIVE" : null;
				string inclusiveCloseString = higher_inclusive.EqualsSimple("Y") ? " INCLUSIVE" : null;
				prostgresPartDescriptor.AppendLine(
					$"{extraComma}FROM ('{lowValue}'){inclusiveStringLower} TO ('{highValue}'){inclusiveCloseString}");
			}, r =>
			{
				sTABSCHEMA = r.GetOrdinal("TABSCHEMA");
				sTABNAME = r.GetOrdinal("TABNAME");
				sCOLNAME = r.GetOrdinal("COLNAME");
				sSEQNO = r.GetOrdinal("SEQNO");
				sLOWVALUE = r.GetOrdinal("LOWVALUE");
				sLOWINCLUSIVE = r.GetOrdinal("LOWINCLUSIVE");
				sHIGHVALUE = r.GetOrdinal("HIGHVALUE");
				sHIGHINCLUSIVE = r.GetOrdinal("HIGHINCLUSIVE");
			});

		// Grab last one.
		Conclude();
	}

	/// <inheritdoc />
	public override string PartitioningDdl(IPartitioningDescriptor descriptor,
		IReadOnlyCollection<string> targetColumnNames)
	{
		// Nothing is produced for a missing descriptor, or when the target column count is zero or
		// differs from the descriptor's.
		if (descriptor == null)
			return null;
		if (targetColumnNames == null || targetColumnNames.Count == 0 ||
		    targetColumnNames.Count != descriptor.ColumnNames.Length)
			return null;
		// This partitioning scheme only supports one column.
		StringBuilder sb = new StringBuilder();

		// Only the first target column is used as the range key.
		string cn = targetColumnNames.First();

		switch (descriptor)
		{
			case DatePartitioning ddescriptor:
			{
				// At least two boundaries are needed. The first pair forms the opening range, and
				// each later boundary adds one ENDING AT range. For example, boundaries 0, 100,
				// 200 give STARTING FROM (0) INCLUSIVE ENDING AT (100) INCLUSIVE, then ,ENDING AT
				// (200) INCLUSIVE.
				if (ddescriptor.Boundaries.Length < 2)
					return null;
				string[] p = ddescriptor.Boundaries.Select(a => $"'{a.ToSqlDate()}'").ToArray();
				sb.AppendLine($"PARTITION BY RANGE ({cn})");
				sb.AppendLine($"(STARTING FROM ({p[0]}) INCLUSIVE ENDING AT ({p[1]}) INCLUSIVE");

				foreach (string l in p[2..])
					sb.AppendLine($" ,ENDING AT ({l}) INCLUSIVE");
				sb.Append(')');
				break;
			}
			case ExplicitIntegralPartitioning idescriptor:
			{
				if (idescriptor.Boundaries.Length < 2)
					return null;
				// The invariant culture keeps the numbers free of locale separators in the DDL.
				string[] p = idescriptor.Boundaries.Select(a => a.ToString(CultureInfo.InvariantCulture)).ToArray();
				sb.AppendLine($"PARTITION BY RANGE ({cn})");
				sb.AppendLine($"(STARTING FROM ({p[0]}) INCLUSIVE ENDING AT ({p[1]}) INCLUSIVE");

				foreach (string l in p[2..])
					sb.AppendLine($" ,ENDING AT ({l}) INCLUSIVE");
				sb.Append(')');
				break;
			}
			case SlicedNumericPartitioning sdescriptor:
			{
				// Sliced descriptors provide their boundaries through Slices(), and these are
				// formatted exactly like the explicit integral case.
				long[] slices = sdescriptor.Slices();
				if (slices.Length < 2)
					return null;
				string[] p = slices.Select(a => a.ToString(CultureInfo.InvariantCulture)).ToArray();
				sb.AppendLine($"PARTITION BY RANGE ({cn})");
				sb.AppendLine($"(STARTING FROM ({p[0]}) INCLUSIVE ENDING AT ({p[1]}) INCLUSIVE");
				foreach (string l in p[2..])
					sb.AppendLine($" ,ENDING AT ({l}) INCLUSIVE");
				sb.Append(')');
				break;
			}
		}

		// A descriptor of any other type falls through the switch and yields an empty string
		// rather than null.
		return sb.ToString();
	}

	/// <inheritdoc />
	public override void FetchSingleTableIndexes(Table table)
	{
		FetchIndexes(table.Name);
	}

	/// <inheritdoc />
	public override void FetchAllIndexesAtOnce()
	{
		FetchIndexes();
	}

	/// <summary>
	/// Fetching all of the indexes of a table with an optional filter of table name.
	/// Our method of reading indexes from bulk is still necessary for this engine because this is where we read index comments.
	/// </summary>
	/// <param name="tableNameFilter">An optional filter to restrict the fetched results to only indexes within the given table.</param>
	public void FetchIndexes(QualifiedName tableNameFilter = null)
	{
		// Existing indexes are cleared before reading, so a repeated fetch replaces them rather
		// than adding to them.
		IndexesClear(tableNameFilter);

		string sql =
			$@"SELECT CAST(null AS VARCHAR(128)) AS TABLE_CAT, I.TABSCHEMA AS TABLE_SCHEM, I.TABNAME AS TABLE_NAME,I.COLNAMES AS COLNAME,I.INDNAME AS INDEX_NAME,I.REMARKS AS INDEX_COMMENT,I.METADATA_ONLY,I.UNIQUERULE,I.INDEXTYPE,I.COLCOUNT FROM SYSCAT.INDEXES I WHERE {SystemSchemaFilter("I.TABSCHEMA")}
{TableFilter(tableNameFilter, "I.TABSCHEMA", "I.TABNAME")}
ORDER BY I.TABSCHEMA,I.TABNAME,I.INDNAME";

		FetchIndexes(sql);
	}

	/// <inheritdoc />
	public override TableIndexInfo[] FetchAllIndexes()
	{
		// This query reads all non-system indexes with no table filter, ordered so that each
		// index's rows are grouped under its table.
		string sql =
			$@"SELECT CAST(null AS VARCHAR(128)) AS TABLE_CAT, I.TABSCHEMA AS TABLE_SCHEM, I.TABNAME AS TABLE_NAME,I.COLNAMES AS COLNAME,I.INDNAME AS INDEX_NAME,I.REMARKS AS INDEX_COMMENT,I.METADATA_ONLY,I.UNIQUERULE,I.INDEXTYPE,I.COLCOUNT FROM SYSCAT.INDEXES I WHERE {SystemSchemaFilter("I.TABSCHEMA")} ORDER BY TABSCHEMA,TABNAME,INDEX_NAME,COLCOUNT";

		return FetchAllIndexes(sql);
	}

	/// <inheritdoc />
	public override void FetchSingleTableConstraints(Table table)
	{
		FetchConstraints(table.Name);
	}

	/// <inheritdoc />
	public override void FetchAllConstraintsAtOnce()
	{
		FetchConstraints();
	}

	/// <summary>
	/// Fetching all of the constraints of a table with an optional filter of table name.
	/// Our method of reading constraints from bulk is still necessary for this engine because this is where we read constraint comments.
	/// </summary>
	/// <param name="tableNameFilter">An optional filter to restrict the fetched results to only colunames within the given table.</param>
	public void FetchConstraints(QualifiedName tableNameFilter = null)
	{
		// Existing constraints are cleared before reading, so a repeated fetch replaces them.
		ConstraintsClear(tableNameFilter);

		// The LEFT JOIN keeps constraints that have no key-column rows, with a null COLNAME.
		// Ordering by COLSEQ keeps each constraint's key columns in their declared order.
		string sql =
			$@"SELECT CAST(null AS VARCHAR(128)) AS TABLE_CAT, I.TABSCHEMA AS TABLE_SCHEM, I.TABNAME AS TABLE_NAME,K.COLNAME,I.CONSTNAME AS CONSTRAINT_NAME,I.REMARKS AS CONSTRAINT_COMMENT,I.TYPE AS CONSTRAINT_TYPENAME FROM SYSCAT.TABCONST I LEFT JOIN SYSCAT.KEYCOLUSE K ON K.TABSCHEMA = I.TABSCHEMA AND K.TABNAME = I.TABNAME AND K.CONSTNAME = I.CONSTNAME WHERE {SystemSchemaFilter("I.TABSCHEMA")}
{TableFilter(tableNameFilter, "I.TABSCHEMA", "I.TABNAME")}
ORDER BY I.TABSCHEMA,I.TABNAME,I.CONSTNAME,K.COLSEQ";

		FetchConstraints(sql);
	}

	/// <inheritdoc />
	public override TableFkInfo[] FetchAllForeignKeys()
	{
		// Foreign-key and referenced column lists arrive as single strings (FK_COLNAMES,
		// PK_COLNAMES), and the shared overload receives them as they are.
		string sql =
			$@"SELECT CAST(null AS VARCHAR(128)) AS TABLE_CAT, I.TABSCHEMA AS TABLE_SCHEM, I.TABNAME AS TABLE_NAME,I.FK_COLNAMES AS COLNAME,I.CONSTNAME AS CONSTRAINT_NAME,I.REFTABSCHEMA,I.REFTABNAME,I.PK_COLNAMES FROM SYSCAT.REFERENCES I WHERE {SystemSchemaFilter("I.TABSCHEMA")} ORDER BY I.TABSCHEMA,I.TABNAME,I.CONSTNAME";

		return FetchAllForeignKeys(sql);
	}

	/// <inheritdoc />
	public override IBulkLoader NewBulkLoader(BulkLoaderSettings settings)
	{
		return new Db2BulkLoader(this, settings);
	}

	private void EstablishSession()
	{
		// The version fields are reset first, so values from an earlier session cannot survive if
		// the lookup returns nothing.
		ParentServer.Version = null;
		ParentServer.MinorVersion = 0;
		ParentServer.BuildVersion = 0;

		// Get Version
		string nativeversion = ExecuteScalarSafe(@"SELECT service_level FROM TABLE(sysproc.env_get_inst_info()) AS inst_info").Item2.ToNullableString();

		ParentServer.NativeVersion = nativeversion;
		// The "DB2 v" prefix is removed. The rest is split on dots: the second part becomes
		// MinorVersion and the third BuildVersion, both parsed with ToIntegerSafe.
		ParentServer.Version = nativeversion.ReplaceSimple("DB2 v", null);

		string[] indices = ParentServer.Version.SplitSimple('.');

		if (indices.Length > 1)
		{
			ParentServer.MinorVersion = indices[1].ToIntegerSafe();

			if (indices.Length > 2)
				ParentServer.BuildVersion = indices[2].ToIntegerSafe();
		}
	}
}
