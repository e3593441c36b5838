/*
 * Runs every PostgreSQL-specific step of the conversion tool through the Npgsql connection owned
 * by the parent server. Connect opens that connection, reads the server version and sets feature
 * flags such as partition support, escape mode, spatial support and Unicode, and later queries
 * read those flags to pick version-specific SQL. Each Fetch method clears its part of the shared
 * model, runs one catalog query and streams the rows through ProcessRecordsSafe. Most of them
 * resolve column ordinals once in a header callback and then find the owning table by qualified
 * name. ReadMetadataAsync fixes the order: tables and domain types are loaded before columns, and
 * columns before indexes and foreign keys, because those look up columns by ordinal position. The
 * remaining members build DDL text, map column types to Npgsql parameter types and read procedure,
 * function and cursor results.
 */
using System;
using System.Buffers;
using System.Collections;
using System.Collections.Frozen;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Data;
using System.Data.Common;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using Meta;
using Meta.Databases.Postgres;
using Meta.Extensions;
using Meta.Interfaces;
using Meta.Model;
using Meta.Partitioning;
using Meta.Partitioning.Descriptors;
using Meta.Readers;
using Meta.Writer;
using Npgsql;
using NpgsqlTypes;
using Util;
using Util.Extensions;
using static Util.Extensions.ObjectExtensions;
using Trigger = Meta.Model.Trigger;

namespace MetaAdapter.Dbs.Postgres;

/// <summary>
/// The PostgreSQL database.
/// </summary>
public partial class PostgresDatabase : ParsingDatabase, IDatabaseList, IDatabase, IConnValidation
{
	/// <summary>
	/// Backing field for IsUnicode; Connect sets it from the server encoding.
	/// </summary>
	private bool isUnicode;
	/// <summary>
	/// Backing field for SupportsSpatial; Connect sets it from pg_available_extensions.
	/// </summary>
	private bool supportsSpatial;

	/// <summary>
	/// Creates a new <see cref="PostgresDatabase" /> instance.
	/// </summary>
	/// <param name="info">The connection profile.</param>
	/// <param name="server">The database parent <see cref="Server" />.</param>
	public PostgresDatabase(ConnInfo info, Server server) : this(info.PostgresConnInfo.Database, server)
	{
		// The chained constructor has already taken the database name from this same profile; the
		// profile itself and its Postgres section are kept here for later connections and queries.
		Info = info;
		dbInfo = info.PostgresConnInfo;
		// A SQL list of pg_class relkind codes that is pasted into many queries. It covers
		// ordinary tables 'r', partitioned tables 'p' and foreign tables 'f', and with
		// IncludeViews also views 'v' and materialized views 'm'.
		tablesFilter = dbInfo.IncludeViews ? "('r', 'p', 'v', 'm', 'f')" : "('r', 'p', 'f')";
	}

	/// <summary>
	/// Creates a new <see cref="PostgresDatabase" /> instance.
	/// </summary>
	/// <param name="info">The connection profile.</param>
	public PostgresDatabase(ConnInfo info) : this(info, new PostgresServer(info))
	{
	}

	/// <summary>
	/// Configures the Postgres database and column classes, by injecting the correct <see cref="Func{T,TResult}" /> delegates into the static
	/// fields of the <see cref="IDatabase" /> and <see cref="TableColumn" /> classes.
	/// Call this once at application startup.
	/// </summary>
	public static void Creator()
	{
		// Registers factories keyed by engine type, so shared code can build this database and
		// PostgresColumn without referencing them directly; the column factory takes its arguments
		// in swapped order.
		IDatabase.creators[EngineType.Postgres] = a => new PostgresDatabase(a);
		TableColumn.Creator[EngineType.Postgres] = static (a, b) => new PostgresColumn(b, a);
	}

	#region Overridden properties

	/// <inheritdoc />
	public override bool IsUnicode
	{
		get => isUnicode;
		set => isUnicode = value;
	}

	/// <inheritdoc />
	public override bool CanCreateBlankDatabase => true;

	/// <inheritdoc />
	public override bool CanReadAllMetadataAtOnce => true;

	/// <inheritdoc />
	public override bool SupportsUserDataTypes => true;

	/// <inheritdoc />
	public override bool SupportsSpatial
	{
		get => supportsSpatial;
		set => supportsSpatial = value;
	}

	/// <summary>
	/// Column types that make OptimalLoadMode choose multi-row VALUES over bulk loading when any
	/// column of a table has one of them.
	/// </summary>
	private static readonly FrozenSet<ColumnType> effectiveBulkLoadTypes = new HashSet<ColumnType>{
		ColumnType.CHAR,
		ColumnType.NCHAR,
		ColumnType.VARCHAR,
		ColumnType.NVARCHAR,
		ColumnType.ENUM,
		ColumnType.SET_mysql,
		ColumnType.TEXT,
		ColumnType.NTEXT,
		ColumnType.BLOB,
		ColumnType.IMAGE_mssql
	}.ToFrozenSet();

	/// <inheritdoc />
	public override ApproximateTableSizesMode ApproximateTableSizesCapability => ApproximateTableSizesMode.AllTables;
	
	/// <inheritdoc />
	public override IdentifierComparisonMode NameComparisonMode => IdentifierComparisonMode.LowercasedInsensitive;

	/// <summary>
	/// Set only in the constructor; it is a literal parenthesised list, not a parameter, and it is
	/// interpolated straight into SQL.
	/// </summary>
	private readonly string tablesFilter;

	// The Postgres section of the connection settings, which the constructor keeps.
	private readonly Meta.Databases.Postgres.PostgresConnInfo dbInfo;

	/// <summary>
	/// Lowercase reserved names exposed through ReservedColumnNames.
	/// </summary>
	private readonly ImmutableHashSet<string> reservedWords = new HashSet<string>{
		"analyse",
		"analyze",
		"current_date",
		"current_time",
		"current_timestamp",
		"current_user",
		"current_role",
		"current_catalog",
		"array",
		"any",
		"all"
	}.ToImmutableHashSet();

	#endregion

	/// <summary>
	/// Casts the server's shared connection; every command, adapter and batch in this class runs on
	/// it, and the cast throws if that connection is not an Npgsql one.
	/// </summary>
	private NpgsqlConnection Npgsql() => (NpgsqlConnection) ParentServer.Connection.DbConnection;

	#region Overrides of ParsingDatabase

	/// <inheritdoc />
	public override void Connect()
	{
		// The SSH tunnel is reopened before anything touches the connection, because the host and
		// port it forwards are the ones the connection uses.
		ReopenSshTunnel(dbInfo.Server, dbInfo.Port);

		try
		{
			// AppContext switches are process-wide, so these two profile options affect every
			// Npgsql connection in the process. They are set before this connection opens.
			AppContext.SetSwitch("Npgsql.DisableDateTimeInfinityConversions", !dbInfo.DateTimeInfinityConversions);
			AppContext.SetSwitch("Npgsql.EnableLegacyTimestampBehavior", dbInfo.LegacyTimestampBehavior);

			// The database name is switched in before Open, so the connection opens straight into
			// the profile's database.
			ParentServer.Connection.UseDatabase(Name.Name);
			ParentServer.Connection.DbConnection.Open();
			// FetchVersion must run first: SetEscapeMode and most Fetch queries branch on the
			// major version it sets.
			FetchVersion();
			// Raises the notice threshold so that server messages below WARNING are not sent to
			// the client during the session.
			ExecuteSqlSafe("set client_min_messages = WARNING", 30);
			SetEscapeMode();

			// pg_available_extensions lists extensions that can be installed on the server, so
			// this flag means PostGIS is available there, not that it is installed in this
			// database.
			SupportsSpatial = ExecuteScalarSafe("select exists (select name from pg_available_extensions where name = 'postgis')", 30).Item2.ToNullableInteger() == 1;

			var encoding = ExecuteScalarSafe("select getdatabaseencoding()", 30).Item2.ToNullableString();
			// Only the encoding name UTF8, as matched by EqualsSimple, counts as Unicode; every
			// other server encoding leaves IsUnicode false.
			IsUnicode = encoding.EqualsSimple("UTF8");
		}
		catch (Exception e)
		{
			// On any failure the tunnel opened above is closed again and the original exception is
			// rethrown unchanged.
			Util.Helper.DebugLog(e);
			CloseSshTunnel();
			throw;
		}
	}

	/// <summary>
	/// Placeholders are stored first, so a failed query or parse leaves a known version text and
	/// "0.0.0". The number is cut from the version() banner: for "PostgreSQL 15.4 on x86_64",
	/// startIndex skips to the first digit and endIndex runs over digits and dots, giving "15.4".
	/// Errors are logged and swallowed, and the flags below are still evaluated against whatever
	/// version was stored; with "0.0.0" they stay unset. These flags are only ever set to true
	/// here, never reset.
	/// </summary>
	protected void FetchVersion()
	{
		try
		{
			ParentServer.NativeVersion = "Postgres (unknown version)";
			ParentServer.Version = "0.0.0";

			var version = ExecuteScalar("select version()", 30).ToString();
			ParentServer.NativeVersion = version;

			var startIndex = 0;

			while (!char.IsDigit(version[startIndex]))
				startIndex++;

			var endIndex = startIndex;

			while (endIndex < version.Length && (char.IsDigit(version[endIndex]) || version[endIndex] == '.'))
				endIndex++;

			ParentServer.Version = version[startIndex..endIndex];
		}
		catch (Exception e)
		{
			Util.Helper.DebugLog(e);
		}

		// CockroachDB is excluded even when it reports a major version of 10 or higher.
		if (ParentServer.MajorVersion >= 10 && Engine.Type != EngineType.CockroachDB)
		{
			SupportsOverridingSystemValue = true;
			SupportsPartitions = true;
		}
	}

	/// <summary>
	/// When partitions are supported, this appends a clause that drops partitioned parent tables
	/// (relkind 'p') from a query. Otherwise it returns null, which interpolates as nothing.
	/// Callers must pass the pg_class alias, because the default value is null. It is virtual so
	/// derived engines can change the filter.
	/// </summary>
	protected virtual string? PartitionFilterSql(string tableAlias = null!) => SupportsPartitions ? $"""
		and {tableAlias}.relkind != 'p'
		""" : null;

	/// <summary>
	/// pg_index.indkey is an int2vector; on servers before 9 it is cast to int2[] before
	/// array_to_string. Either way the result is a comma list of attribute numbers such as "1,3",
	/// which ParseOrdinals reads.
	/// </summary>
	private string IndexKeyListSql(string column)
	{
		if (ParentServer.MajorVersion < 9)
		{
			return $"""
				array_to_string({column}::int2[], ',')
				""";
		}

		return "array_to_string(" + column + ", ',')";
	}

	/// <summary>
	/// The same as IndexKeyListSql, but for pg_constraint.conkey and confkey, which are turned into
	/// comma lists of column numbers for foreign-key matching.
	/// </summary>
	private string ConstraintKeyListSql(string column)
	{
		if (ParentServer.MajorVersion < 9)
		{
			return "array_to_string(" + column + "::int2[], ',')";
		}

		return "array_to_string(" + column + ", ',')";
	}

	/// <inheritdoc />
	public override Task<ResultTuple> CreateDatabaseAsync(ConnInfo info, Action<(string started, string succeeded)> callback = null)
	{
		// The database name goes through Expanded, while the owner is inserted as the profile's
		// user name. The statement runs through ExecuteSqlOnMaster, because the target database
		// does not exist yet to connect to.
		var sql = $"""
			create database {Expanded(dbInfo.Database)} with owner = {Expanded(dbInfo.Username)};
			""";

		return ExecuteSqlOnMaster(sql);
	}

	/// <inheritdoc />
	public override void DropDatabase()
	{
		// A fresh connection to the "postgres" database is used, because a database cannot be
		// dropped while a session is connected to it.
		var connectionString = new NpgsqlConnectionStringBuilder
		{
			Host = dbInfo.Server,
			Port = dbInfo.Port,
			Username = dbInfo.Username,
			Password = dbInfo.Password,
			Database = "postgres"
		};

		using var npgsql = new NpgsqlConnection(connectionString.ConnectionString);
		// The statements run as separate commands: every backend connected to the target, found by the
		// bound @database name, is terminated first, so that the drop is not refused because of
		// open sessions.
		var kill = "SELECT pg_terminate_backend(pid) from pg_stat_activity WHERE datname = @database;";
		var drop = $"drop database {Expanded(dbInfo.Database)};";

		var cmd = new NpgsqlCommand(kill, npgsql);
		cmd.Parameters.AddWithValue("database", dbInfo.Database);
		npgsql.Open();
		cmd.ExecuteNonQuery();
		new NpgsqlCommand(drop, npgsql).ExecuteNonQuery();
		npgsql.Close();
	}


	/// <summary>
	/// The profile is cloned with Database set to "postgres", and the SQL runs on a separate
	/// database object. Exceptions become a Failure result carrying the message instead of being
	/// thrown, and the temporary connection is always disconnected.
	/// </summary>
	protected async Task<ResultTuple> ExecuteSqlOnMaster(string sql)
	{
		var result = ResultTuple.Success;

		var dbInfo = Info.Clone() with {Database = "postgres"};
		// The Postgres section is set as well, because the constructor takes the database name
		// from PostgresConnInfo.Database, not from the top-level profile.
		dbInfo.PostgresConnInfo.Database = "postgres";

		var db = GetDatabase(dbInfo);

		try
		{
			await db.ConnectAsync();
			await db.ExecuteSqlAsync(sql);
		}
		catch (Exception e)
		{
			result = ResultTuple.Failure(e.Message, nameof(PostgresDatabase));
		}
		finally
		{
			db.Disconnect();
		}

		return result;
	}

	/// <summary>
	/// A SQL list of system schemas that most catalog queries exclude; it is virtual so derived
	/// engines can widen it.
	/// </summary>
	protected virtual string InternalSchemas => "('pg_catalog', 'information_schema')";

	/// <inheritdoc />
	public override string DefaultSchema => "public";

	/// <inheritdoc />
	public override void FetchSchemas()
	{
		// Schemas are rebuilt from information_schema.schemata. The ordinal starts at -1 and the
		// header callback sets it before any row is read.
		ClearSchemas();
		var colSchemaName = -1;

		ProcessRecordsSafe("select schema_name from information_schema.schemata", record =>
		{
			var schema = record[colSchemaName].ToString();
			AddSchema(schema);
		}, reader =>
		{
			colSchemaName = reader.GetOrdinal("schema_name");
		});
	}

	/// <inheritdoc />
	public override void FetchUserDataTypes()
	{
		// Domain and other non-base types are loaded only on version 9 and up; older servers get
		// an empty list.
		ClearUserDataTypes();

		if (ParentServer.MajorVersion < 9)
			return;

		// typtype <> 'b' drops base types, and the relkind test drops the row types that tables,
		// partitioned tables, views, materialized views and foreign tables create. coalesce prefers
		// the element type's formatted name and falls back to the base type's, or the type's own,
		// formatted name.
		var sql = $"""
			select
			t.typname as type_name,
			n.nspname as type_schema,
			coalesce(
				format_type(nullif(t.typelem, 0), null),
				pg_catalog.format_type(coalesce(nullif(t.typbasetype, 0), t.oid), t.typtypmod)
			) as type,
			not t.typnotnull as is_nullable
			from pg_type as t
			left join pg_class c on c.oid = t.typrelid
			join pg_namespace as n on n.oid = t.typnamespace
			left join pg_type as bt on t.typbasetype = bt.oid
			where (c.relkind is null or c.relkind not in ('r', 'p', 'v', 'm', 'f'))
				and t.typtype <> 'b'
				and n.nspname not in {InternalSchemas}
			order by type_schema, type_name;
			""";

		var SchemaOrdinal = -1;
		var NameOrdinal = -1;
		var BaseTypeOrdinal = -1;
		var IsNullableOrdinal = -1;

		ProcessRecordsSafe(sql, record =>
		{
			var schema = record[SchemaOrdinal].ToString();
			var name = record[NameOrdinal].ToString();
			var fullType = record[BaseTypeOrdinal].ToString();
			var isNullable = record[IsNullableOrdinal].ToBoolean();

			// The formatted type text, such as "numeric(10,2)" or "integer[]", is parsed into a
			// ColumnDataType; ParseDataType returns null for shapes it cannot read.
			var columnDataType = ParseDataType(fullType);

			// If array then the base type is an "array of" that array type.
			if (columnDataType != null && fullType.EndsWithSimple("[]"))
				columnDataType.ColumnType = ColumnType.ARRAY;

			var udt = new UserDataType(new QualifiedName(schema, name), columnDataType, isNullable);
			// The definition is rebuilt locally as create domain text by UserDataTypeDdlCreate,
			// not read from the server.
			udt.Definition = UserDataTypeDdlCreate(udt);
			AddUserDataType(udt);
		}, reader =>
		{
			SchemaOrdinal = reader.GetOrdinal("type_schema");
			NameOrdinal = reader.GetOrdinal("type_name");
			BaseTypeOrdinal = reader.GetOrdinal("type");
			IsNullableOrdinal = reader.GetOrdinal("is_nullable");
		});
	}

	/// <summary>
	/// Reuses PostgresColumn's name parser through a throwaway column. Text without a closing
	/// bracket is parsed whole. Otherwise the name before '(' is parsed and the numbers are read:
	/// "numeric(10,2)" gives name "numeric", numbers "10,2", Precision 10 and Scale 2, while
	/// "varchar(50)" gives Precision 50. More than two comma parts returns null, and non-numeric
	/// parts make Convert.ToInt32 throw.
	/// </summary>
	private ColumnDataType? ParseDataType(string dataTypeString)
	{
		dataTypeString = dataTypeString.ToLowerInvariant().Trim();
		var column = new PostgresColumn("_", Engine);

		if (!dataTypeString.EndsWith(')'))
		{
			column.ParseTypeName(dataTypeString);
			return column.DataType;
		}

		var split = dataTypeString.SplitSimple('(');
		column.ParseTypeName(split[0]);

		if (split.Length == 1)
			return column.DataType;

		var numbers = split[1].ReplaceSimple(")", string.Empty);

		if (numbers.Contains(','))
		{
			split = numbers.SplitSimple(',');

			if (split.Length != 2)
				return null;

			column.DataType.Precision = Convert.ToInt32(split[0]);
			column.DataType.Scale = Convert.ToInt32(split[1]);
		}
		else
		{
			column.DataType.Precision = Convert.ToInt32(numbers);
		}

		return column.DataType;
	}

	/// <inheritdoc />
	public override string UserDataTypeDdlCreate(UserDataType item, QualifiedName? nameOverride = null)
	{
		// Builds a create domain statement. It uses the array element type when one is set, and
		// otherwise a type rebuilt from SystemType, Precision and Scale, written out through its
		// string form. A non-nullable type gets a trailing "not null", so the result looks like:
		// create domain <name> as <type> not null;
		var name = nameOverride ?? item.Name;
		var expandedName = Expanded(name);

		var type = item.ArrayElementDataType ?? new ColumnDataType(Engine.Type, item.SystemType)
		{
			Precision = item.Precision,
			Scale = item.Scale
		};

		var nullable = item.Nullable ? string.Empty : "not null";
		return $"create domain {expandedName} as {type} {nullable};";
	}

	/// <inheritdoc />
	public override string UserDataTypeDdlDrop(UserDataType item, QualifiedName? nameOverride = null)
	{
		// Mirrors UserDataTypeDdlCreate, using the override name when one is given.
		var name = nameOverride ?? item.Name;
		var expandedName = Expanded(name);
		return $"drop domain {expandedName};";
	}

	/// <inheritdoc />
	public override string DropUDTDdl(QualifiedName udtName) => "drop type " + Expanded(udtName);

	/// <inheritdoc />
	public override Task FetchSequences()
	{
		// Below version 10 the method returns before clearing, so sequences loaded earlier are
		// kept. Columns are read by name, so no header callback is needed.
		if (ParentServer.MajorVersion < 10)
			return Task.CompletedTask;

		SequencesClear();

		return ProcessRecordsSafeAsync("select * from information_schema.sequences", record =>
		{
			var schema = record["sequence_schema"].ToString();
			var name = record["sequence_name"].ToString();

			var start = record["start_value"].ToLong();
			var increment = record["increment"].ToLong();
			var min = record["minimum_value"].ToNullableLong();
			var max = record["maximum_value"].ToNullableLong();
			var isCycling = record["cycle_option"].ToBoolean();
			// information_schema.sequences has no cache_size column (pg_sequences has); a missing one reads as null.
			var cacheOrdinal = ((System.Data.IDataRecord)record).TryGetOrdinal("cache_size");
			var cacheSize = cacheOrdinal >= 0 ? record[cacheOrdinal].ToNullableInteger() : null;

			// Every sequence is recorded as a 64-bit integer with precision -1, whatever data type
			// the server reports for it.
			var dataType = new ColumnDataType(EngineType.Postgres, ColumnType.I8)
			{
				Precision = -1
			};

			Sequence seq = new(schema, name)
			{
				DataType = dataType,
				Start = start,
				Increment = increment,
				Min = min,
				Max = max,
				IsCycling = isCycling,
				IsCached = cacheSize is > 1,
				CacheSize = cacheSize
			};

			SequenceAdd(seq);
		});
	}

	/// <inheritdoc />
	public override void FetchTables(bool includeViews)
	{
		// Lists relations of the kinds in tablesFilter outside the internal schemas, together with
		// each one's comment from obj_description. PartitionFilterSql removes partitioned parents
		// when the server supports partitions. Versions up to 10 and later versions run separate
		// query texts.
		ClearTables();
		int
			SchemaOrdinal = -1,
			NameOrdinal = -1,
			CommentOrdinal = -1;

		var sql = ParentServer.MajorVersion <= 10 ? $"""
			select
				n.nspname as "table_schema",
				c.relname as "table_name",
				pg_catalog.obj_description(c.oid) as "table_comment"
			from pg_catalog.pg_class as c
			left join pg_catalog.pg_namespace as n on n.oid = c.relnamespace
			where n.nspname not in {InternalSchemas}
				and c.relkind in {tablesFilter}
				{PartitionFilterSql("c")};
			""" : $"""
			select
				n.nspname as "table_schema",
				c.relname as "table_name",
				pg_catalog.obj_description(c.oid) as "table_comment",
				(c.relkind = 'p') as is_partitioned
			from pg_catalog.pg_class as c
			left join pg_catalog.pg_namespace as n on n.oid = c.relnamespace
			where n.nspname not in {InternalSchemas}
				and c.relkind in {tablesFilter}
				{PartitionFilterSql("c")};
			""";

		ProcessRecordsSafe(sql, record =>
		{
			var schema = record[SchemaOrdinal].ToString();
			var name = record[NameOrdinal].ToString();
			var comment = record[CommentOrdinal].ToNullableString();
			var qualifiedName = new QualifiedName(schema, name);

			AddTable(qualifiedName, comment);
		}, reader =>
		{
			SchemaOrdinal = reader.GetOrdinal("table_schema");
			NameOrdinal = reader.GetOrdinal("table_name");
			CommentOrdinal = reader.GetOrdinal("table_comment");
		});
	}

	/// <inheritdoc />
	public override async Task<(bool Success, TableSizeInformation[] Sizes)> GetApproximateTableSizesAsync(QualifiedName[] tableNames = null)
	{
		// Servers before 9 return (false, empty), so callers can tell the sizes were not fetched.
		if (ParentServer.MajorVersion < 9)
			return (false, Array.Empty<TableSizeInformation>());

		// Bytes come from pg_table_size on the table's oid (null for a table dropped meanwhile,
		// where a name cast to regclass would fail the whole query). Rows are live plus
		// dead tuple counts from the statistics system, so both numbers are estimates.
		// GetTableFilterSql limits the query to tableNames when some are given.
		var sql = $"""
			select
				n.nspname as "table_schema"
				,c.relname as "table_name"
				,pg_table_size(c.oid) as "byte_count"
				,(
					pg_catalog.pg_stat_get_live_tuples(c.oid) +
					pg_catalog.pg_stat_get_dead_tuples(c.oid)
				) as "record_count"
			from pg_catalog.pg_class as c
			left join pg_catalog.pg_namespace as n on n.oid = c.relnamespace
			where n.nspname not in {InternalSchemas}
				and c.relkind in {tablesFilter}
				{PartitionFilterSql("c")}
				{GetTableFilterSql(tableNames, "n.nspname", "c.relname")};
			""";

		int
			SchemaOrdinal = -1,
			NameOrdinal = -1,
			BytesOrdinal = -1,
			RecordCountOrdinal = -1;

		var sizes = new List<TableSizeInformation>();

		await ProcessRecordsSafeAsync(sql, record =>
		{
			var schema = record[SchemaOrdinal].ToString();
			var name = record[NameOrdinal].ToString();
			// Negative sizes or counts from the statistics are turned into null instead of being
			// reported.
			var bytes = record[BytesOrdinal].ToNullableLong().NullIfLessThan(0);
			var records = record[RecordCountOrdinal].ToNullableLong().NullIfLessThan(0);

			var qualifiedName = new QualifiedName(schema, name);

			TableSizeInformation trio = new()
			{
				Name = qualifiedName,
				Bytes = bytes,
				RecordCount = records
			};

			sizes.Add(trio);
		}, reader =>
		{
			SchemaOrdinal = reader.GetOrdinal("table_schema");
			NameOrdinal = reader.GetOrdinal("table_name");
			BytesOrdinal = reader.GetOrdinal("byte_count");
			RecordCountOrdinal = reader.GetOrdinal("record_count");
		});

		return (true, sizes.ToArray());
	}

	/// <inheritdoc />
	public override string TableCommentSql(QualifiedName tableName, string comment) =>
		$"""
		comment on table {Expanded(tableName)} is '{Escape(comment)}';
		""";

	/// <inheritdoc />
	public override Table NewTable(QualifiedName name) => new PostgresTable(name, this);

	/// <summary>
	/// Adapts the base SetTableForFetch, which works on Table, to PostgresTable callers. A local
	/// receives the base result and is cast back only on success, so a failed lookup leaves the
	/// caller's cached table untouched. The ref lets one cached table carry across consecutive
	/// rows.
	/// </summary>
	protected bool SetTableForFetch(QualifiedName tableName, [NotNullWhen(true)] ref PostgresTable table,
	                                string message)
	{
		Table t = null!;
		var ok = base.SetTableForFetch(tableName, ref t!, message);

		if (ok)
			table = (PostgresTable) t;

		return ok;
	}

	/// <inheritdoc />
	public override async Task FetchPartitioning(QualifiedName tableNameFilter = null)
	{
		// Each row is one child partition. "key" is the parent's pg_get_partkeydef text, read
		// through ExpressionOrdinal, and "expr" is the child's bound from pg_get_expr, read
		// through NameOrdinal. The order by parent then child keeps each parent's rows together,
		// and FlushPartitioning relies on that to hand the gathered boundaries to the right table.
		PartitioningClear(tableNameFilter);

		const string sql = """
			select
			ns.nspname as table_schema,
			parent.relname as table_name,
			inh.inhrelid::regclass as child,
			pg_get_expr(child.relpartbound, inh.inhrelid) as expr,
			pg_get_partkeydef(parent.oid) as key
			from pg_catalog.pg_inherits as inh
			join pg_catalog.pg_class as parent on (inh.inhparent = parent.oid)
			join pg_catalog.pg_class as child  on (inh.inhrelid  = child.oid)
			join pg_catalog.pg_namespace as ns on (parent.relnamespace = ns.oid)
			where parent.relkind = 'p'
			order by inh.inhparent::regclass::varchar, child;
			""";

		int
			SchemaOrdinal = -1,
			TableOrdinal = -1,
			ExpressionOrdinal = -1,
			NameOrdinal = -1;

		Table currentTable = null!;
		var boundaries = new List<string>(32);

		await ProcessRecordsSafeAsync(sql, r =>
		{
			var schema = (string) r[SchemaOrdinal];
			var name = (string) r[TableOrdinal];
			var item = (string) r[NameOrdinal];

			if (!TryGetTable(schema, name, out var t, "error"))
				return;

			// Partitioning is still null on the first row for a parent, since PartitioningClear
			// has run. The previous parent is flushed first so that boundaries from different
			// tables never mix.
			if (t.Partitioning == null)
			{
				FlushPartitioning();

				// Initialize.
				currentTable = t;

				// The key column's type decides the descriptor, so the columns are loaded on
				// demand if the tables were read without them.
				if (!t.ColumnsFetched)
				{
					FetchSingleTableColumns(t, false);
				}

				// The text between the brackets of the key definition is split on commas, and only
				// the first key column is used; for a key "RANGE (id)" the column is "id".
				var streams = ((string) r[ExpressionOrdinal]).SubstringBound('(', ')').SplitSimple(',');
				if (!TryGetColumn(t, streams[0], out var column, "error"))
					return;

				var type = column.DataType.ColumnType;


				// The descriptor follows the key column type: integral, fractional, date/time or
				// text, and every other type gets NoPartitioning. Boundaries start as null and are
				// filled by FlushPartitioning.
				IPartitioningDescriptor desc;

				if (type.IsNumberIntegral())
				{
					desc = new ExplicitIntegralPartitioning(column.Name, null);
				}
				else if (type.IsNumberFractional())
				{
					desc = new ExplicitDecimalPartitioning(column.Name, null, new SimpleDataType(column.DataType, ColumnType.Unknown));
				}
				else if (type.IsDateTime())
				{
					desc = new DatePartitioning(column.Name, new SimpleDataType(column.DataType, ColumnType.Unknown), null);
				}
				else if (type.IsText())
				{
					desc = new ExplicitStringPartitioning(column.Name, null);
				}
				else
				{
					desc = new NoPartitioning();
				}
				
				t.Partitioning = new(desc);
			}
			
			// Boundaries are gathered only for descriptors whose Type is not the default value.
			// The first comma value inside the bound's brackets is kept, MINVALUE and MAXVALUE are
			// skipped, and single quotes are trimmed, so "'abc'" is stored as abc.
			if (t.Partitioning!.Descriptor.Type != default)
			{
				item = item.SubstringBound('(', ')');
				var boundary = item.SplitSimple(',')[0];

				if (!boundary.EqualsAnySimple(new[] { "MINVALUE", "MAXVALUE" }))
					boundaries.Add(boundary.Trim('\''));
			}
		}, r =>
		{
			SchemaOrdinal = r.GetOrdinal("table_schema");
			TableOrdinal = r.GetOrdinal("table_name");
			ExpressionOrdinal = r.GetOrdinal("key");
			NameOrdinal = r.GetOrdinal("expr");
		});

		// The last parent has no following row to trigger its flush, so it is flushed once more
		// after the loop.
		FlushPartitioning();

		// Converts the gathered boundary strings to the descriptor's element type: long, decimal,
		// DateTime or string. The Convert calls use the invariant culture. Conversion errors are
		// logged and swallowed, which leaves that table's boundaries unset.
		void FlushPartitioning()
		{
			try
			{
				if (currentTable?.Partitioning != null)
				{
					var desc = currentTable.Partitioning.Descriptor;

					if (desc is ExplicitIntegralPartitioning e)
					{
						e.Boundaries = boundaries.Select(a => Convert.ToInt64(a, CultureInfo.InvariantCulture)).ToArray();
					}
					else if (desc is ExplicitDecimalPartitioning e1)
					{
						e1.Boundaries = boundaries.Select(a => Convert.ToDecimal(a, CultureInfo.InvariantCulture)).ToArray();
					}
					else if (desc is DatePartitioning e2)
					{
						e2.Boundaries = boundaries.Select(a => Convert.ToDateTime(a, CultureInfo.InvariantCulture)).ToArray();
					}
					else if (desc is ExplicitStringPartitioning e3)
					{
						e3.Boundaries = boundaries.ToArray();
					}
				}

				boundaries.Clear();
			}
			catch (Exception ex)
			{
				Util.Helper.DebugLog(ex);
			}
		}
	}

	/// <inheritdoc />
	public override ImmutableHashSet<string> ReservedColumnNames => reservedWords;

	/// <inheritdoc />
	public override void FetchAllTableColumnsAtOnce()
	{
		// Every table's columns are cleared first, then one unfiltered query fills them all.
		Tables.ForEach(a => a.ClearColumns());
		FetchTableColumns();
	}

	/// <inheritdoc />
	public override void FetchSingleTableColumns(Table table, bool includeViews)
	{
		// Clears and refills a single table by calling the shared query with that table's name as
		// the filter.
		table.ClearColumns();
		FetchTableColumns(table.Name);
	}

	/// <inheritdoc />
	public virtual void FetchTableColumns(QualifiedName? tableNameFilter = null)
	{
		// Each version-dependent fragment puts constant columns in place of ones the server lacks,
		// so every version returns rows with the same column names and DefineColumn can read them
		// all the same way.
		var columnNullable = ParentServer.MajorVersion >= 9 ? $"""
			columns.is_nullable = 'NO' as not_null,
			"""	: "false as not_null,";

		var columnIdentity = ParentServer.MajorVersion >= 9 ? $"""
			columns.is_identity = 'YES' as is_sequence,
			"""	: "false as is_sequence,";

		var columnGenerated = ParentServer.MajorVersion >= 10 ? $"""
			columns.is_generated <> 'NEVER' as is_generated,
			columns.generation_expression,
			""" : "false as is_generated, null as generation_expression, ";

		var guid = ParentServer.MajorVersion >= 13 ? "gen_random_uuid()" : "md5(random()::text)::uuid";

		// pg_attribute is joined through the regclass of the quoted table name and the column
		// name, to get the column comment and type oid; to_regclass gives null (no row) for a table
		// dropped meanwhile, where a ::regclass cast would fail the whole query. The ordering by
		// schema, table and position keeps a table's rows together, which lets currentTable carry across rows.
		var sql = $"""
			select
				{columnNullable}
				{guid} as uuid,
				{columnIdentity}
				{columnGenerated}
				columns.table_schema,
				columns.table_name,
				columns.column_name,
				columns.ordinal_position,
				columns.column_default,
				columns.column_default is not null as has_default,
				coalesce(columns.character_maximum_length, columns.numeric_precision) as max_length,
				columns.numeric_scale,
				columns.datetime_precision,
				col_description(pg_attribute.attrelid, pg_attribute.attnum) as column_comment,
				coalesce(columns.domain_name, columns.udt_name)::varchar as base_data_type,
				columns.domain_name is not null as type_is_domain,
				(case
					when columns.domain_name is not null
						then columns.domain_schema
					when columns.udt_schema <> 'pg_catalog'
						then columns.udt_schema
				end)::varchar as user_defined_schema,
				(case
					when data_type = 'USER-DEFINED'
						then true
					when udt_schema = 'pg_catalog'
						then false
					else true
				end) as type_is_udt,
				pg_attribute.atttypid::int as type_oid
			from information_schema.columns
			join pg_attribute on 
				attrelid = to_regclass(format('%I.%I', table_schema, table_name)) and
				attname = column_name
			join pg_class as c on c.oid = pg_attribute.attrelid
			where table_schema not in {InternalSchemas}
				and c.relkind in {tablesFilter}
				{PartitionFilterSql("c")}
				{TableFilter(table: tableNameFilter)}
			order by table_schema, table_name, ordinal_position;
			""";

		// Shared across rows; SetTableForFetch replaces it when the table name changes.
		Table currentTable = null!;
		
		ProcessRecordsSafe(sql, record =>
		{
			var position = record["ordinal_position"].ToInteger();
			var schema = record["table_schema"].ToString();
			var tableName = record["table_name"].ToString();
			var name = record["column_name"].ToString();

			var qname = new QualifiedName(schema, tableName);

			// Rows whose table is not in the model are skipped with the given message.
			if (!SetTableForFetch(qname, ref currentTable, "column references invalid table."))
				return;

			var column = (PostgresColumn) currentTable.AddColumn(name);
			column.Ordinal = position;

			// The ordinal is set before DefineColumn, and indexes and foreign keys later match
			// columns by this position.
			DefineColumn(record, currentTable, column);
		});
	}

	/// <inheritdoc />
	public override string ColumnCommentSql(QualifiedName tableName, string columnName, string comment) =>
		$"""
		comment on column {Expanded(tableName)}.{Expanded(columnName)} is '{Escape(comment)}';
		""";

	/// <summary>
	/// NotNull is first taken from information_schema. DefineDataType may then replace it for
	/// domains, and DefineDefault needs the final ColumnType, so the two steps must run in this
	/// order.
	/// </summary>
	protected void DefineColumn(IDataRecord record, Table table, TableColumn col)
	{
		col.NotNull = Convert.ToBoolean(record["not_null"]);
		col.Comment = Util.Helper.AsString(record["column_comment"]);

		DefineDataType();
		DefineDefault();

		void DefineDataType()
		{
			var baseDataType = record["base_data_type"].ToString();

			// A known domain copies the system type, precision, scale and nullability from the
			// user data type loaded earlier. An unknown domain gets a blank type. Both branches
			// return before the precision rules below.
			if (record["type_is_domain"].ToBoolean())
			{
				var udtName = new QualifiedName(record["user_defined_schema"].ToString(), baseDataType);
				var userDataType = UserDataTypeFind(udtName);

				if (userDataType != null)
				{
					col.NotNull = !userDataType.Nullable;
					col.DataType = new ColumnDataType(EngineType.Postgres)
					{
						UserTypeName = udtName,
						ColumnType = userDataType.SystemType,
						Precision = userDataType.Precision,
						Scale = userDataType.Scale
					};
					return;
				}

				col.DataType = new ColumnDataType(EngineType.Postgres);
				return;
			}

			// Array types are named after their element type with a leading underscore, so "_int4"
			// gives the element "int4". An element type in a user schema becomes a user-defined
			// type; pg_catalog elements have no user_defined_schema and are parsed as built-in
			// types.
			if (baseDataType.StartsWithSimple("_"))
			{
				var item = baseDataType[1..];

				var t = record["user_defined_schema"]?.ToString();
				ColumnDataType arrayColumnDataType;

				if (t.HasContent())
				{
					arrayColumnDataType = new ColumnDataType(EngineType.Postgres)
					{
						ColumnType = ColumnType.UserDefinedType,
						UserTypeName = new(t, item)
					};
				}
				else
				{
					col.ParseTypeName(item);
					arrayColumnDataType = col.DataType;
				}

				col.DataType = new ColumnDataType(EngineType.Postgres)
				{
					ColumnType = ColumnType.ARRAY,
					ArrayElementType = arrayColumnDataType
				};
			}
			else if (baseDataType.EqualsSimple("text"))
			{
				// text has no length: max_length is null, so the rule below turns it into TEXT.
				col.DataType.ColumnType = ColumnType.VARCHAR;
			}
			else if (record["type_is_udt"].ToBoolean())
			{
				var udtSchema = record["user_defined_schema"]?.ToString();
				col.DataType.ColumnType = ColumnType.UserDefinedType;

				col.DataType.UserTypeName = udtSchema.HasContent()
					? new QualifiedName(udtSchema, baseDataType)
					: new QualifiedName(baseDataType, false);
			}
			else if (Convert.ToInt32(record["type_oid"]) > 100000 && baseDataType != "OID" &&
			         baseDataType != "BIGOID" && baseDataType != "INT2VECTOR" && baseDataType != "SMALLOID")
			{
				col.DataType.ColumnType = ColumnType.UserDefinedType;
				col.DataType.UserTypeName = new QualifiedName(baseDataType, false);
			}
			else
			{
				col.ParseTypeName(baseDataType);

				// A name the built-in parser does not know is kept as a user-defined type instead
				// of being left Unknown.
				if (col.DataType.ColumnType == ColumnType.Unknown && baseDataType.HasContent())
				{
					col.DataType.ColumnType = ColumnType.UserDefinedType;
					col.DataType.UserTypeName = new QualifiedName(baseDataType, false);
				}
			}

			if (!col.DataType.Valid)
				col.DataType.Scale = 0;

			var typ = col.DataType;

			// Precision is coalesce(character_maximum_length, numeric_precision), or 0 when both
			// are null, and scale is numeric_scale. So varchar(50) gives 50, and numeric(10,2)
			// gives precision 10 and scale 2.
			typ.Precision = record["max_length"].ToNullableInteger() ?? 0;
			typ.Scale = record["numeric_scale"].ToNullableInteger() ?? 0;

			// Date and time types use datetime_precision instead, with -1 when the server reports
			// none.
			if (typ.ColumnType.IsDateTime())
			{
				var precision = record["datetime_precision"].ToNullableInteger();
				typ.Precision = precision ?? -1;
			}

			// Arrays never carry a precision of their own; the element type holds any sizing.
			if (typ.Precision != -1 && typ.ColumnType == ColumnType.ARRAY)
				typ.Precision = -1;

			// NCHAR and NVARCHAR lengths are halved, so a reported 100 becomes 50.
			if (typ.Precision != -1 &&
			    typ.ColumnType is ColumnType.NCHAR or ColumnType.NVARCHAR)
			{
				typ.Precision /= 2;
			}

			// A character column that ends with no length (text, or varchar or bpchar declared
			// without one) is turned into TEXT.
			if (typ.Precision == 0 && typ.ColumnType is ColumnType.CHAR or ColumnType.NCHAR or ColumnType.VARCHAR)
				typ.ColumnType = ColumnType.TEXT;

			if (typ.Precision == 0 && typ.ColumnType == ColumnType.DECIMAL)
			{
				// `numeric` column with unconstrained precision.
				typ.Precision = 30;
				typ.Scale = 10;
			}
		}

		// Casts are removed before checking, so "nextval('t_id_seq'::regclass)" becomes
		// "nextval('t_id_seq')". Such a value marks the column as incrementing and clears the
		// parsed default. Identity columns have no column_default, so the else branch takes their
		// incrementing flag from is_sequence.
		void DefineDefault()
		{
			if (Convert.ToBoolean(record["has_default"]))
			{
				var v1 = Util.Helper.AsString(record["column_default"]).ReplaceSimple("::regclass", string.Empty).ReplaceSimple("::text", string.Empty).Trim();
				v1 = PostgresEngine.TrimCastedExpression(v1);
				col.Default = Engine.ParseDefaultValue(v1, col.DataType.ColumnType);
				col.Incrementing = v1.StartsWithSimple("nextval") || v1.StartsWithSimple(@"""identity""");

				if (col.Incrementing)
					col.Default!.Clear();
			}
			else
			{
				var identity = Convert.ToBoolean(record["is_sequence"]);
				col.Incrementing = identity;
			}
		}
	}

	/// <inheritdoc />
	public override void FetchSingleTableIndexes(Table table) => FetchIndexes(table.Name);

	/// <inheritdoc />
	public override void FetchAllIndexesAtOnce() => FetchIndexes();

	/// <inheritdoc />
	public void FetchIndexes(QualifiedName? tableNameFilter = null)
	{
		IndexesClear(tableNameFilter);

		var sql = $"""
			select distinct nspname as table_schema, pg_class.relname as table_name, pg_class_index.relname as index_name, indisunique as is_unique, indisprimary as is_primary, {IndexKeyListSql("indkey")} as columns
			from pg_index
			join pg_class on pg_index.indrelid = pg_class.oid
			join pg_namespace on pg_class.relnamespace = pg_namespace.oid
			join pg_class as pg_class_index on pg_index.indexrelid = pg_class_index.oid
			where nspname not in {InternalSchemas}
				and pg_class.relkind in {tablesFilter}
				{TableFilter(tableNameFilter, prefix: "pg_class.")};
			""";

		int
			SchemaNameOrdinal = -1,
			TableNameOrdinal = -1,
			IndexNameOrdinal = -1,
			IsUniqueOrdinal = -1,
			IsPrimaryOrdinal = -1,
			ColumnOrdinalsOrdinal = -1;

		PostgresTable CurrentTable = null!;

		ProcessRecordsSafe(sql, record =>
		{
			var schemaName = record[SchemaNameOrdinal].ToString();
			var tableName = record[TableNameOrdinal].ToString();
			var indexName = record[IndexNameOrdinal].ToString();
			var isUnique = record[IsUniqueOrdinal].ToBoolean();
			var isPrimary = record[IsPrimaryOrdinal].ToBoolean();
			var c = record[ColumnOrdinalsOrdinal].ToString();

			var qualifiedTableName = new QualifiedName(schemaName, tableName);

			if (!SetTableForFetch(qualifiedTableName, ref CurrentTable, $"index {indexName} references an invalid table."))
				return;

			var index = CurrentTable.AddIndex(indexName);

			// Primary is checked first because a primary index is also flagged unique; otherwise
			// the type stays as AddIndex set it.
			if (isPrimary)
			{
				index.Type = IndexType.Primary;
			}
			else if (isUnique)
			{
				index.Type = IndexType.Unique;
			}

			var columnOrdinals = ParseOrdinals(c);

			foreach (var n in columnOrdinals)
			{
				var columnName = CurrentTable.GetColumnByOrdinal(n)?.Name;

				if (columnName == null)
				{
					var eng = Engine.Type.Description();
					Util.Helper.DebugLog(eng, $"Cannot find a column on table {tableName} named {indexName} for ordinal {n}");
					continue;
				}

				index.AddColumn(columnName);
			}
		}, r =>
		{
			SchemaNameOrdinal = r.GetOrdinal("table_schema");
			TableNameOrdinal = r.GetOrdinal("table_name");
			IndexNameOrdinal = r.GetOrdinal("index_name");
			IsUniqueOrdinal = r.GetOrdinal("is_unique");
			IsPrimaryOrdinal = r.GetOrdinal("is_primary");
			ColumnOrdinalsOrdinal = r.GetOrdinal("columns");
		});
	}

	/// <summary>
	/// "2,5" becomes 2 and 5, and null becomes an empty sequence. The conversion is lazy, so a
	/// malformed number throws only when the result is enumerated.
	/// </summary>
	private static IEnumerable<int> ParseOrdinals(string? c) =>
		c?.SplitSimple(',').Select(a => Convert.ToInt32(a)) ?? Enumerable.Empty<int>();

	/// <inheritdoc />
	public override TableIndexInfo[] FetchAllIndexes()
	{
		// A lighter listing than FetchIndexes: only schema, table and index names, with no column
		// or uniqueness details. It is stored in IndexInfos and returned as an array copy.
		IndexInfos.Clear();

		var sql = $"""
			select nspname as table_schema, pg_class.relname as table_name, pg_class_index.relname as index_name
			from pg_index
			join pg_class on pg_index.indrelid = pg_class.oid
			join pg_namespace on pg_class.relnamespace = pg_namespace.oid
			join pg_class as pg_class_index on pg_index.indexrelid = pg_class_index.oid
			and nspname not in {InternalSchemas};
			""";

		int
			colTableSchema = -1,
			colTableName = -1,
			colIndexName = -1;

		ProcessRecordsSafe(sql, record =>
		{
			var tableSchema = record[colTableSchema].ToString()!;
			var tableName = record[colTableName].ToString()!;
			var indexName = record[colIndexName].ToString()!;

			TableIndexInfo index = new(new(tableSchema, tableName), indexName);

			IndexInfos.Add(index);
		}, reader =>
		{
			colTableSchema = reader.GetOrdinal("table_schema");
			colTableName = reader.GetOrdinal("table_name");
			colIndexName = reader.GetOrdinal("index_name");
		});

		return IndexInfos.ToArray();
	}

	/// <inheritdoc />
	public override string IndexSql(QualifiedName tableName, string indexName, IndexColumn[] indexColumns,
	                                IndexType type, IndexSubType subType)
	{
		// Builds the index DDL: each column goes through Expanded, and descending columns get "
		// desc". A primary type becomes alter table ... add constraint ... primary key; other
		// types become create [unique] index ... on the table, ended by the engine's statement
		// delimiter.
		var fullIndexName = Expanded(indexName);
		var fullTableName = Expanded(tableName);

		var columns = indexColumns.Select(ic => $"{Expanded(ic.Name)}{(ic.SortDirection == Meta.Model.Index.IndexDirection.Descending ? " desc" : "")}")
			.ToArray();

		if (type != IndexType.Primary)
		{
			return
				$"""
				create {(type == IndexType.Unique ? "unique" : string.Empty)} index {fullIndexName}
				on {fullTableName}({string.Join(", ", columns)}){Engine.StatementDelimiter}
				""";
		}

		return $"""
			alter table {fullTableName} add constraint {fullIndexName} primary key ({string.Join(", ", columns)});
			""";
	}

	/// <inheritdoc />
	public override void FetchSingleTableConstraints(Table table) => FetchTableConstraints(table.Name);

	/// <inheritdoc />
	public override void FetchAllConstraintsAtOnce() => FetchTableConstraints(null);

	/// <summary>
	/// Reads only foreign keys (contype 'f'). conkey and confkey are parallel arrays: the i-th
	/// local column references the i-th foreign column. So "1,2" with "3,1" pairs local column 1
	/// with foreign column 3, and local column 2 with foreign column 1.
	/// </summary>
	void FetchTableConstraints(QualifiedName? tableFilter)
	{
		ConstraintsClear(tableFilter);

		var sql = $"""
			select
				ns.nspname as table_schema,
				cl.relname as table_name,
				fns.nspname as foreign_table_schema,
				fcl.relname as foreign_table_name,
				con.conname as constraint_name,
				{ConstraintKeyListSql("con.conkey")} as columns,
				{ConstraintKeyListSql("con.confkey")} as foreign_columns,
				con.confupdtype::text as fk_update_rule,
				con.confdeltype::text as fk_delete_rule
			from pg_constraint as con
			join pg_class as cl on cl.oid = con.conrelid
			join pg_namespace as ns on ns.oid = cl.relnamespace
			join pg_class as fcl on fcl.oid = con.confrelid
			join pg_namespace as fns on fns.oid = fcl.relnamespace
			where con.contype = 'f'
				and ns.nspname not in {InternalSchemas}
				{TableFilter(tableFilter, prefix: "cl.")}
			order by table_schema, table_name, constraint_name;
			""";

		int
			SchemaOrdinal = -1,
			TableOrdinal = -1,
			ForeignSchemaOrdinal = -1,
			ForeignTableOrdinal = -1,
			ConstraintNameOrdinal = -1,
			ColumnsOrdinal = -1,
			ForeignColumnsOrdinal = -1,
			UpdateActionOrdinal = -1,
			DeleteActionOrdinal = -1;

		PostgresTable? currentTable = null;

		ProcessRecordsSafe(sql, record =>
		{
			var schema = record[SchemaOrdinal].ToString();
			var tableName = record[TableOrdinal].ToString();
			var foreignSchema = record[ForeignSchemaOrdinal].ToString();
			var foreignTableName = record[ForeignTableOrdinal].ToString();
			var constraintName = record[ConstraintNameOrdinal].ToString();
			var columns = record[ColumnsOrdinal].ToNullableString();
			var foreignColumns = record[ForeignColumnsOrdinal].ToNullableString();
			var updateRule = record[UpdateActionOrdinal].ToString();
			var deleteRule = record[DeleteActionOrdinal].ToString();

			var qualifiedTableName = new QualifiedName(schema, tableName);

			// Both the referencing and the referenced table must be in the model; otherwise the
			// row is skipped with a logged message.
			if (!SetTableForFetch(qualifiedTableName, ref currentTable,
			                      $"constraint key references invalid table {constraintName}."))
				return;

			PostgresTable foreignTable = null!;

			var qualifiedForeignTableName = new QualifiedName(foreignSchema, foreignTableName);

			if (!SetTableForFetch(qualifiedForeignTableName, ref foreignTable,
			                      $"constraint key references invalid foreign table {constraintName}."))
				return;

			// AddOrUpdateForeignKey reuses an existing key of the same name, and both actions are
			// decoded from pg_constraint's one-letter codes.
			var constraint = currentTable.AddOrUpdateForeignKey(constraintName, qualifiedForeignTableName);
			constraint.UpdateAction = ParseForeignKeyAction(updateRule);
			constraint.DeleteAction = ParseForeignKeyAction(deleteRule);

			// If the table hasn't been linked yet, then we need to fetch its column names.
			if (foreignTable.ColumnsFetched == false)
			{
				// The referenced table's columns are loaded through a separate database object on
				// its own connection. The same table instance is added to it and filled there. Any
				// failure is swallowed, and then each column that cannot be matched is logged in
				// the loop below.
				var db = new PostgresDatabase(Info);

				try
				{
					db.AddTable(foreignTable);
					db.Connect();
					db.FetchSingleTableColumns(foreignTable, false);
				}
				catch
				{
					// ignored
				}
				finally
				{
					db.Disconnect();
				}
			}

			var columnIndexes = ParseOrdinals(columns).ToArray();
			var foreignColumnIndexes = ParseOrdinals(foreignColumns).ToArray();

			// The loop runs over the local column list; pg_constraint stores conkey and confkey
			// with the same length.
			for (var i = 0; i < columnIndexes.Length; i++)
			{
				var columnPosition = columnIndexes[i];
				var foreignColumnPosition = foreignColumnIndexes[i];
				var column = currentTable.GetColumnByOrdinal(columnPosition)?.Name;
				var foreignColumn = foreignTable.GetColumnByOrdinal(foreignColumnPosition)?.Name;

				if (column.IsNullOrEmpty())
				{
					Util.Helper.DebugLog(
						$"Cannot find a column on {currentTable.Name} named {constraintName} for ordinal {columnPosition}");
				}
				else if (foreignColumn.IsNullOrEmpty())
				{
					Util.Helper.DebugLog(
						$"Cannot find a column on {currentTable.Name} named {constraintName} for foreign table {foreignTable.Name} for ordinal {columnPosition}");
				}
				else
				{
					constraint.AddFkColumn(column ?? columnPosition.ToString(), foreignColumn ?? foreignColumnPosition.ToString());
				}
			}
		}, r =>
		{
			SchemaOrdinal = r.GetOrdinal("table_schema");
			TableOrdinal = r.GetOrdinal("table_name");
			ForeignSchemaOrdinal = r.GetOrdinal("foreign_table_schema");
			ForeignTableOrdinal = r.GetOrdinal("foreign_table_name");
			ConstraintNameOrdinal = r.GetOrdinal("constraint_name");
			ColumnsOrdinal = r.GetOrdinal("columns");
			ForeignColumnsOrdinal = r.GetOrdinal("foreign_columns");
			UpdateActionOrdinal = r.GetOrdinal("fk_update_rule");
			DeleteActionOrdinal = r.GetOrdinal("fk_delete_rule");
		});
	}

	/// <summary>
	/// Decodes pg_constraint's action letters: a no action, r restrict, c cascade, n set null, d
	/// set default. The text is upper-cased first, so case does not matter, and null or unknown
	/// text maps to NoAction.
	/// </summary>
	internal static ForeignKeyAction ParseForeignKeyAction(string rule) => rule?.ToUpperInvariant() switch
	{
		"A" => ForeignKeyAction.NoAction,
		"R" => ForeignKeyAction.Restrict,
		"C" => ForeignKeyAction.Cascade,
		"N" => ForeignKeyAction.SetNull,
		"D" => ForeignKeyAction.SetDefault,
		_ => ForeignKeyAction.NoAction
	};

	/// <inheritdoc />
	public override TableFkInfo[] FetchAllForeignKeys()
	{
		// Fills FkInfos with name-level foreign key information from information_schema, with no
		// column pairs. Constraint names are compared using this database's NameComparisonMode.
		FkInfos.Clear();

		var sql = $"""
			select tc.constraint_name,
				kcu.table_schema,
				kcu.table_name,
				ccu.table_schema as foreign_table_schema,
				ccu.table_name as foreign_table_name
			from information_schema.table_constraints as tc
			join information_schema.key_column_usage as kcu on tc.constraint_name = kcu.constraint_name
				and tc.table_schema = kcu.table_schema
			join information_schema.constraint_column_usage as ccu on ccu.constraint_name = tc.constraint_name
			where constraint_type = 'FOREIGN KEY'
				and tc.table_schema not in {InternalSchemas}
			order by kcu.table_schema,
				kcu.table_name;
			""";

		var SchemaOrdinal = -1;
		var TableOrdinal = -1;
		var ForeignSchemaOrdinal = -1;
		var ForeignTableOrdinal = -1;
		var ConstraintNameOrdinal = -1;

		ProcessRecordsSafe(sql, record =>
		{
			var tableSchema = record[SchemaOrdinal].ToString();
			var tableName = record[TableOrdinal].ToString();
			var foreignTableSchema = record[ForeignSchemaOrdinal].ToString();
			var foreignTableName = record[ForeignTableOrdinal].ToString();
			var constraintName = record[ConstraintNameOrdinal].ToString();
			var t = new QualifiedName(tableSchema, tableName);
			var to = new QualifiedName(foreignTableSchema, foreignTableName);
			var name = new QualifiedName(constraintName, NameComparisonMode);

			var fk = new TableFkInfo
			{
				ConstraintName = name,
				TableName = t,
				ForeignTableName = to
			};

			FkInfos.Add(fk);
		}, reader =>
		{
			SchemaOrdinal = reader.GetOrdinal("table_schema");
			TableOrdinal = reader.GetOrdinal("table_name");
			ForeignSchemaOrdinal = reader.GetOrdinal("foreign_table_schema");
			ForeignTableOrdinal = reader.GetOrdinal("foreign_table_name");
			ConstraintNameOrdinal = reader.GetOrdinal("constraint_name");
		});

		return FkInfos.ToArray();
	}

	#endregion

	#region Object code

	/// <inheritdoc />
	public override Task FetchViewsDdl()
	{
		// Version 9 and up also read materialized views ('m') and mark them. pg_get_viewdef with
		// true returns the pretty-printed query body, not a full create statement. GetOrAddView
		// reuses an existing view object of the same name.
		ClearViews();

		var sql = ParentServer.MajorVersion >= 9 ? """
			select
				n.nspname as "table_schema",
				c.relname as "table_name",
				pg_get_viewdef(c.oid, true) as "definition",
				(c.relkind = 'm') as is_materialized
			from pg_catalog.pg_class as c
			left join pg_catalog.pg_namespace as n on n.oid = c.relnamespace
			where n.nspname not in ('pg_catalog', 'information_schema')
				and c.relkind in ('v', 'm');
			""" : """
			select
				n.nspname as "table_schema",
				c.relname as "table_name",
				pg_get_viewdef(c.oid, true) as "definition",
				false as is_materialized
			from pg_catalog.pg_class as c
			left join pg_catalog.pg_namespace as n on n.oid = c.relnamespace
			where n.nspname not in ('pg_catalog', 'information_schema')
				and c.relkind = 'v';
			""";

		int
			SchemaOrdinal = -1,
			NameOrdinal = -1,
			DefinitionOrdinal = -1,
			MaterializedOrdinal = -1;

		return ProcessRecordsSafeAsync(sql, record =>
		{
			var viewSchema = record[SchemaOrdinal].ToString();
			var viewName = record[NameOrdinal].ToString();
			var definition = record[DefinitionOrdinal].ToNullableString();
			var materialized = record[MaterializedOrdinal].ToBoolean();
			var qualifiedName = new QualifiedName(viewSchema, viewName);

			View view = GetOrAddView(qualifiedName);
			view.Definition = definition;
			view.IsMaterialized = materialized;
		}, reader =>
		{
			SchemaOrdinal = reader.GetOrdinal("table_schema");
			NameOrdinal = reader.GetOrdinal("table_name");
			DefinitionOrdinal = reader.GetOrdinal("definition");
			MaterializedOrdinal = reader.GetOrdinal("is_materialized");
		});
	}

	/// <inheritdoc />
	public override Task FetchFunctionsDdl() => FetchItemDdls('f');

	/// <inheritdoc />
	public override Task FetchProceduresDdl() => FetchItemDdls('p');

	/// <summary>
	/// prokind 'f' selects functions and 'p' procedures. pg_get_functiondef returns the complete
	/// create or replace text. The left join together with the proname not-null test keeps only
	/// namespaces that have routines.
	/// </summary>
	string ItemDdlSql(char itemType) => $"""
		select n.nspname as "table_schema",
		       pp.proname as "table_name",
		       pg_get_functiondef(pp.oid) as "definition"
		from pg_catalog.pg_namespace as n
		left join pg_catalog.pg_proc as pp on pp.pronamespace = n.oid
		where pp.proname is not null
			and n.nspname not in {InternalSchemas}
			{(ParentServer.MajorVersion >= 11 ? $"and pp.prokind = '{itemType}'" : itemType == 'f' ? "and not pp.proisagg" : "and false")};
		""";

	/// <inheritdoc />
	public Task FetchItemDdls(char itemType)
	{
		// Only the matching collection is cleared; any other character clears nothing but still
		// runs the query.
		switch (itemType)
		{
			case 'f':
				ClearFunctions();
				break;
			case 'p':
				ClearProcedures();
				break;
		}

		var sql = ItemDdlSql(itemType);

		int
			NameOrdinal = -1,
			SchemaOrdinal = -1,
			DefinitionOrdinal = -1;

		return ProcessRecordsSafeAsync(sql, record =>
		{
			var schema = record[SchemaOrdinal].ToString();
			var name = record[NameOrdinal].ToString();
			var ddl = record[DefinitionOrdinal].ToNullableString();

			var qualifiedName = new QualifiedName(schema, name);

			switch (itemType)
			{
				case 'f':
				{
					// Overloads share a qualified name, so a later overload's definition replaces
					// an earlier one on the same object.
					var func = GetOrAddFunction(qualifiedName)!;
					func.Definition = ddl;
					break;
				}
				case 'p':
				{
					var proc = GetOrAddProcedure(qualifiedName)!;
					proc.Definition = ddl;
					break;
				}
			}
		}, reader =>
		{
			SchemaOrdinal = reader.GetOrdinal("table_schema");
			NameOrdinal = reader.GetOrdinal("table_name");
			DefinitionOrdinal = reader.GetOrdinal("definition");
		});
	}

	/// <inheritdoc />
	public override Task FetchTriggersDdl()
	{
		// information_schema.triggers returns one row per event, so a trigger that fires on insert
		// and update arrives twice, and EnableAction is called with each row's event. pg_trigger
		// is joined by trigger name and owning table. A tgenabled value of 'D' marks a disabled trigger.
		ClearTriggers();

		int
			colTriggerSchema = -1,
			colTriggerName = -1,
			colTriggerTableSchema = -1,
			colTriggerTableName = -1,
			colTriggerActionTiming = -1,
			colTriggerEventManipulation = -1,
			colTriggerIsConstraint = -1,
			colTriggerIsDisabled = -1,
			colDefinition = -1;

		const string sql = """
			select trigger_schema, trigger_name, event_object_schema as table_schema, event_object_table as table_name,
			event_manipulation, action_timing, trigger_name like 'RI_%' as is_constraint,
			pg_trigger.tgenabled::text as is_disabled,
			action_statement as definition
			from information_schema.triggers
			left join pg_trigger on pg_trigger.tgname = trigger_name
				and pg_trigger.tgrelid = format('%I.%I', event_object_schema, event_object_table)::regclass
			where trigger_schema not in ('pg_catalog', 'information_schema');
			""";

		return ProcessRecordsSafeAsync(sql, record =>
		{
			var triggerSchema = record[colTriggerSchema].ToString();
			var triggerName = record[colTriggerName].ToString();
			var tableSchema = record[colTriggerTableSchema].ToString();
			var tableName = record[colTriggerTableName].ToString();
			var actionTiming = record[colTriggerActionTiming].ToString();
			var eventManipulation = record[colTriggerEventManipulation].ToString();
			var isConstraint = record[colTriggerIsConstraint].ToBoolean();
			var isDisabled = record[colTriggerIsDisabled].ToString() == "D";
			var definition = record[colDefinition].ToNullableString();

			Trigger trigger = AddTrigger(new QualifiedName(triggerSchema, triggerName));
			trigger.TableName = new(tableSchema, tableName);
			trigger.IsDisabled = isDisabled;
			// ParseTime receives the timing with a constraint marker, for example "BEFORE no
			// constraint" or "AFTER constraint"; the marker comes from the RI_ name pattern.
			trigger.ParseTime(actionTiming + (isConstraint ? " constraint" : " no constraint"));
			trigger.EnableAction(eventManipulation);
			trigger.Definition = definition;
		}, r =>
		{
			colTriggerSchema = r.GetOrdinal("trigger_schema");
			colTriggerName = r.GetOrdinal("trigger_name");
			colTriggerTableName = r.GetOrdinal("table_name");
			colTriggerTableSchema = r.GetOrdinal("table_schema");
			colTriggerActionTiming = r.GetOrdinal("action_timing");
			colTriggerEventManipulation = r.GetOrdinal("event_manipulation");
			colTriggerIsConstraint = r.GetOrdinal("is_constraint");
			colTriggerIsDisabled = r.GetOrdinal("is_disabled");
			colDefinition = r.GetOrdinal("definition");
		});
	}

	/// <inheritdoc />
	public override string DropTriggerDdl(Trigger trigger)
	{
		// PostgreSQL's drop trigger needs the owning table, so the on clause is used whenever a
		// table name is known; otherwise the base DDL is returned.
		var tableName = trigger.TableName;

		if (tableName?.Name.HasContent() == true)
		{
			return $"""
				drop trigger {Expanded(trigger.Name.Name)} on {Expanded(trigger.TableName)}{Engine.StatementDelimiter}
				""";
		}

		return base.DropTriggerDdl(trigger);
	}

	#endregion

	/// <inheritdoc />
	public override DbParameter GetParameter(CommandParameter parameter)
	{
		// Interval values given as numbers are treated as seconds. A decimal 1.5 becomes 1.5 ×
		// 10,000,000 = 15,000,000 ticks, which is 1.5 seconds, and other numeric types go through
		// TimeSpan.FromSeconds. Non-numeric values are passed through unchanged.
		var dbType = GetDbType(parameter.Type);
		var value = parameter.Value;

		if (parameter.Type == ColumnType.INTERVAL)
		{
			switch (value)
			{
				case decimal from:
					value = TimeSpan.FromTicks(decimal.ToInt64(from * TimeSpan.TicksPerSecond));
					break;
				case not null when Util.Helper.IsNumber(value):
					value = TimeSpan.FromSeconds(Convert.ToDouble(value));
					break;
			}
		}

		// The Npgsql type is set explicitly from GetDbType instead of being inferred from the CLR
		// value.
		return new NpgsqlParameter(parameter.Name, value) { NpgsqlDbType = dbType };
	}

	/// <inheritdoc />
	public override DbCommandBuilder GetCommandBuilder(DbDataAdapter adapter) => new NpgsqlCommandBuilder((NpgsqlDataAdapter) adapter);

	/// <inheritdoc />
	public override DbCommand GetCommand(string sql, int timeout = 30) => new NpgsqlCommand(sql, Npgsql(), (NpgsqlTransaction?) Transaction)
	{
		CommandTimeout = timeout
	};

	/// <inheritdoc />
	[MethodImpl(MethodImplOptions.AggressiveInlining)]
	public override object? GetValueSource(IDataReader reader, int fieldIndex, ColumnType columnType, int? precision = null)
	{
		// Reads the raw value. An InvalidCastException on a fractional column yields null, and on
		// any other type it is rethrown. Overflow, range and index errors on numeric columns yield
		// 0; on other types they propagate.
		try
		{
			return reader.GetValue(fieldIndex);
		}
		catch (InvalidCastException)
		{
			if (columnType.IsNumberFractional())
				return null;

			throw;
		}
		catch (Exception e) when (e is OverflowException or ArgumentOutOfRangeException or IndexOutOfRangeException &&
		                          columnType.IsNumber())
		{
			return 0;
		}
	}

	/// <inheritdoc />
	public override object? GetValueTarget(object? data, ColumnType columnType, bool notNull, int? precision = null)
	{
		// Bit string data comes back as a BitArray; convert it to a '0'/'1' string.
		if (columnType is ColumnType.BIT or ColumnType.VARBIT && data is System.Collections.BitArray bits)
		{
			// Each bit becomes one character, so the bits true, false, true become "101"; all
			// other data is returned as it is.
			var chars = new char[bits.Length];
			for (var i = 0; i < bits.Length; i++)
				chars[i] = bits[i] ? '1' : '0';
			return new string(chars);
		}
		return data;
	}

	#region Per-database methods

	/// <summary>
	/// Yellowbrick lists databases from its sys catalog. Other engines read pg_database without
	/// template databases, sorted by name.
	/// </summary>
	public string DatabasesListSql => Engine.Type != EngineType.Yellowbrick
		? "select datname from pg_database where datistemplate = false order by datname;"
		: "select name from sys.database order by name;";

	/// <summary>
	/// Like ExecuteSqlOnMaster, this targets a clone pointed at "postgres" so that listing works
	/// even when the profile's own database is missing; both database fields are set for the same
	/// reason.
	/// </summary>
	public virtual Task<string[]> GetDatabaseList()
	{
		var dbInfo = Info.Clone() with { Database = "postgres" };
		dbInfo.PostgresConnInfo.Database = "postgres";
		var db = GetDatabase(dbInfo);

		return IDatabaseList.GetDatabaseList(db);
	}

	/// <summary>
	/// Virtual so derived engines can return their own database type for listing and master
	/// connections.
	/// </summary>
	public virtual IDatabaseList GetDatabase(ConnInfo connInfo) => new PostgresDatabase(connInfo);

	/// <summary>
	/// Determines whether the current database profile's database exists on the server, returns true if the database cannot be reached.
	/// </summary>
	public async Task<bool> DatabaseExists()
	{
		try
		{
			var dbs = await GetDatabaseList();
			// Matches the profile's database name against the list with AnyEqualsSimple.
			return dbs.AnyEqualsSimple(Info.PostgresConnInfo.Database);
		}
		catch
		{
			return true;
		}
	}

	#endregion

	/// <inheritdoc />
	public override IBulkLoader NewBulkLoader(BulkLoaderSettings settings) => new PostgresBulkLoader(this, settings);

	/// <inheritdoc />
	public override string BasicDescription
	{
		get
		{
			// Shows "server.database", for example "srv.sales", when a server is set, and
			// otherwise the database name alone.
			if (!dbInfo.Server.IsNullOrWhiteSpace())
				return $"{dbInfo.Server}.{dbInfo.Database}";

			return Name.Name;
		}
	}

	/// <inheritdoc />
	public override string SqlExpressionColumnStringContent(string columnName, ColumnDataType columnDataType, bool targetNotNull, bool collate = false)
	{
		// Adjusts the base expression per type. DECIMAL above precision 28 is cast with a reduced
		// scale of min(28, max(0, scale − (precision − 28))): 38,10 gives numeric(38, 0) and 30,5
		// gives numeric(30, 3). Spatial, network and interval values are read as their text form,
		// where intervals use epoch seconds. With collate set, text columns get collate "C".
		var content = base.SqlExpressionColumnStringContent(columnName, columnDataType, targetNotNull, collate);

		return columnDataType.ColumnType switch
		{
			ColumnType.Unknown => content,
			ColumnType.DECIMAL => columnDataType.Precision <= 28 ? content :
				$"{content}::numeric({columnDataType.Precision}, {Math.Min(28, Math.Max(0, columnDataType.Scale - (columnDataType.Precision - 28)))})",
			ColumnType.GEOGRAPHY => $"ST_AsText({content})",
			ColumnType.GEOMETRY => $"ST_AsText({content})",
			ColumnType.CIDR_pg => $"({content})::text",
			ColumnType.INET_pg => $"({content})::text",
			ColumnType.MACADDR_pg => $"({content})::text",
			ColumnType.INTERVAL => $"extract(epoch from {content})",
			_ => collate && columnDataType.ColumnType.IsText() ? $"{content} collate \"C\"" : content
		};
	}

	/// <inheritdoc />
	public override DbDataAdapter GetAdapter(string sql) => new NpgsqlDataAdapter(sql, Npgsql());

	/// <inheritdoc />
	protected override DbParameter GetParameter(string name, ParameterDirection direction, ColumnType dataType,
	                                            int size) => new NpgsqlParameter(name, GetDbType(dataType), size)
	{
		Direction = direction
	};

	/// <inheritdoc />
	public override bool UseParameterizedDml(ColumnType type) => type != ColumnType.ARRAY;

	/// <inheritdoc />
	public override LoadMode OptimalLoadMode(IEnumerable<ColumnDataType> dataTypes)
	{
		// Returns Bulk unless some column type is in effectiveBulkLoadTypes. [I4, DATE] gives
		// Bulk, [I4, VARCHAR] gives MultiRowValues, and an empty list gives Bulk.
		var a = dataTypes.Select(static a => a.ColumnType).ToArray();

		if (!a.Intersect(effectiveBulkLoadTypes).Any())
			return LoadMode.Bulk;

		return LoadMode.MultiRowValues;
	}

	#region Commands

	/// <summary>
	/// The switch has no fallback arm, so any ColumnType not listed throws
	/// SwitchExpressionException. Unsigned types move to the next wider signed type, for example
	/// UI2 to Integer and UI4 to Bigint. BIT and VARBIT are sent as Varchar, which matches the
	/// '0'/'1' strings GetValueTarget produces.
	/// </summary>
	static NpgsqlDbType GetDbType(ColumnType type)
	{
		var postgresType = type switch
		{
			ColumnType.I1 or ColumnType.UI1 or ColumnType.I2 => NpgsqlDbType.Smallint,
			ColumnType.I3 or ColumnType.UI2 or ColumnType.I4 or ColumnType.YEAR or ColumnType.UI3 => NpgsqlDbType.Integer,
			ColumnType.I8 or ColumnType.UI8 or ColumnType.UI4 => NpgsqlDbType.Bigint,
			ColumnType.DECIMAL or ColumnType.SMALLMONEY_mssql or ColumnType.MONEY_FRAC2 or ColumnType.MONEY_FRAC4 => NpgsqlDbType.Numeric,
			ColumnType.FLOAT or ColumnType.FLOAT_binprecision or ColumnType.DOUBLE => NpgsqlDbType.Double,
			ColumnType.DATE or ColumnType.SMALLDATETIME_mssql => NpgsqlDbType.Date,
			ColumnType.DATETIME or ColumnType.DATETIME2_mssql or ColumnType.TIMESTAMP or ColumnType.TIMESTAMP_BIN => NpgsqlDbType.Timestamp,
			ColumnType.TIMESTAMP_WITH_TZ => NpgsqlDbType.TimestampTz,
			ColumnType.TIME => NpgsqlDbType.Time,
			ColumnType.TIMESPAN or ColumnType.INTERVAL or ColumnType.INTERVAL_DAY_SECOND or ColumnType.INTERVAL_YEAR_MONTH => NpgsqlDbType.Interval,
			ColumnType.BOOLEAN => NpgsqlDbType.Boolean,
			ColumnType.BIT or ColumnType.VARBIT => NpgsqlDbType.Varchar,
			ColumnType.VARBINARYMAX_mssql or ColumnType.BLOB or ColumnType.IMAGE_mssql or ColumnType.TINYBLOB_mysql
				or ColumnType.MEDIUMBLOB_mysql or ColumnType.LONGBLOB_mysql or ColumnType.BINARY or ColumnType.VARBINARY => NpgsqlDbType.Bytea,
			ColumnType.CHAR or ColumnType.NCHAR or ColumnType.ROWID_ora or ColumnType.UROWID_ora => NpgsqlDbType.Char,
			ColumnType.VARCHAR or ColumnType.NVARCHAR or ColumnType.ENUM or ColumnType.SET_mysql => NpgsqlDbType.Varchar,
			ColumnType.VARCHARMAX_mssql or ColumnType.NVARCHARMAX_mssql or ColumnType.TINYTEXT_mysql or ColumnType.MEDIUMTEXT_mysql
				or ColumnType.LONGTEXT_mysql or ColumnType.RAW_ora or ColumnType.TEXT or ColumnType.XML or ColumnType.LONG_RAW_ora or ColumnType.NTEXT or ColumnType.LONG_ora
				=> NpgsqlDbType.Text,
			ColumnType.GUID => NpgsqlDbType.Uuid,
			ColumnType.GEOGRAPHY => NpgsqlDbType.Geography,
			ColumnType.GEOMETRY => NpgsqlDbType.Geometry,
			ColumnType.JSON => NpgsqlDbType.Json,
			ColumnType.JSONB => NpgsqlDbType.Jsonb,
			ColumnType.CITEXT => NpgsqlDbType.Citext,
			ColumnType.CIDR_pg => NpgsqlDbType.Cidr,
			ColumnType.INET_pg => NpgsqlDbType.Inet,
			ColumnType.MACADDR_pg => NpgsqlDbType.MacAddr,
			ColumnType.OID_pg => NpgsqlDbType.Oid,
			ColumnType.HSTORE_pg => NpgsqlDbType.Hstore,
			ColumnType.REFCURSOR => NpgsqlDbType.Refcursor,
		};
			
		return postgresType;
	}

	/// <summary>
	/// Creates a new role with a given name.
	/// </summary>
	/// <param name="role">The role name.</param>
	public async Task CreateRoleAsync(string role)
	{
		var sql = $"""
			create role {Expanded(role)};
			""";

		await ExecuteSqlAsync(sql);
	}

	/// <inheritdoc />
	public override async Task ReadMetadataAsync(Action<MetadataFetchStatus>? callback, CancellationToken token)
	{
		// MetadataFetched stays false until every stage finishes, so an exception leaves it false.
		// Tables come first so that lookups find them, user data types before columns for domain
		// lookups, and columns before indexes and constraints because those match columns by
		// ordinal. Each callback is raised before its stage runs.
		MetadataFetched = false;

		callback?.Invoke(new(this, MetadataFetchStage.Table));
		FetchTables(false);
		callback?.Invoke(new(this, MetadataFetchStage.Schema));
		FetchSchemas();
		callback?.Invoke(new(this, MetadataFetchStage.UserDataType));
		FetchUserDataTypes();
		callback?.Invoke(new(this, MetadataFetchStage.Column));
		FetchAllTableColumnsAtOnce();
		callback?.Invoke(new(this, MetadataFetchStage.Index));
		FetchAllIndexesAtOnce();
		callback?.Invoke(new(this, MetadataFetchStage.Constraint));
		FetchAllConstraintsAtOnce();
		callback?.Invoke(new(this, MetadataFetchStage.View));
		await FetchViewsDdl();
		callback?.Invoke(new(this, MetadataFetchStage.Procedure));
		await FetchProceduresDdl();
		callback?.Invoke(new(this, MetadataFetchStage.Function));
		await FetchFunctionsDdl();
		callback?.Invoke(new(this, true));
		MetadataFetched = true;
	}

	#endregion

	#region Readers

	/// <inheritdoc />
	public override async Task<IDataReader> GetProcedureReader(QualifiedName procName, Parameter[] parameters, int timeout = 30)
	{
		try
		{
			// The command text is only the expanded procedure name; with
			// CommandType.StoredProcedure, Npgsql builds the call statement itself.
			await using var command = GetCommand(Expanded(procName), timeout);
			command.CommandType = CommandType.StoredProcedure;
			command.Transaction = (DbTransaction?) Transaction;

			foreach (var parameter in parameters)
			{
				// Each parameter's precision is passed as its size.
				var param = GetParameter(parameter.Name, parameter.Direction, parameter.DataType.ColumnType,
				                         parameter.DataType.Precision);

				param.Value = parameter.Value;
				command.Parameters.Add(param);
			}

			Logger.LogTrace(command.CommandText);

			// In dry-run mode the command text is logged and null is returned without running
			// anything.
			if (DryRun)
				return null!;

			await command.ExecuteNonQueryAsync();

			// Output and input-output values are copied back into the caller's Parameter objects
			// before the command is disposed; parameters the command does not contain are skipped.
			foreach (var parameter in parameters.Where(a => a.Direction is ParameterDirection.Output or ParameterDirection.InputOutput))
			{
				if (command.Parameters.Contains(parameter.Name))
				{
					parameter.OutputValue = command.Parameters[parameter.Name].Value;
				}
			}

			// No rows are read from the call; output values reach the caller only through the
			// Parameter objects.
			return EmptyReader.Instance;
		}
		catch (Exception e)
		{
			// The connection is repaired through FixConnection before the original exception is
			// rethrown.
			FixConnection(e);
			throw;
		}
	}

	/// <summary>
	/// Only a string cursor name is fetched, quoted with double quotes so case is kept; any other
	/// value gives an empty reader. PostgreSQL closes such cursors at the end of their transaction,
	/// so the fetch must run inside the transaction that opened it.
	/// </summary>
	public override async Task<IDataReader> GetCursorReader(object cursorValue, int timeout = 30) => cursorValue switch
	{
		string name => await GetReaderAsync($"FETCH ALL IN \"{name}\";", timeout),
		_ => EmptyReader.Instance
	};

	#endregion

	#region Command construction

	/// <inheritdoc />
	public override string FunctionCall(QualifiedName name, Parameter[] parameters, bool returnsDataset, bool returnsArray = false)
	{
		// Non-array calls go to the base class. Array results wrap the call with its parameters
		// inlined as literals, giving text of the form array(select(<name>(1, 'x')));
		if (!returnsArray)
			return base.FunctionCall(name, parameters, returnsDataset);

		// array(select(function(a, b, ... n))
		var sql = Expanded(name) + "(";
		sql += string.Join(", ", parameters.Select(a => ValueLiteral(a.Value)));
		sql += ")";

		return $"array(select({sql}))" + ";";
	}

	/// <summary>
	/// Turns a value into SQL literal text. Null and DBNull become null and booleans become true or
	/// false. Numbers use the invariant culture, so 1.5 is written "1.5". Everything else is
	/// converted to text, escaped by Escape and single-quoted.
	/// </summary>
	private string ValueLiteral(object? value) => value switch
	{
		null or DBNull => "null",
		bool b => b ? "true" : "false",
		_ when Util.Helper.IsNumber(value) => Convert.ToString(value, CultureInfo.InvariantCulture) ?? "null",
		_ => $"'{Escape(Convert.ToString(value, CultureInfo.InvariantCulture) ?? string.Empty)}'"
	};

	#endregion

	/// <inheritdoc />
	public override async Task<IDataReader> GetFunctionReader(string commandText, CommandParameter[] parameters,
	                                                        bool returnsRefCursor = false)
	{
		// For refcursor functions, the call is run first and the first column of each row is read
		// as a cursor name. That reader is closed before any FETCH, since an Npgsql connection
		// allows only one open reader. No names give an empty reader and one name gives a single
		// FETCH ALL. Several names are fetched in one NpgsqlBatch, whose reader returns one result
		// set per cursor.
		if (!returnsRefCursor)
		{
			return await base.GetFunctionReader(commandText, parameters, returnsRefCursor);
		}

		List<string> items = new();

		try
		{
			using (var reader = await GetReaderAsync(commandText, 30, parameters))
			{
				while (reader.Read())
				{
					items.Add(reader.GetString(0));
				}
			}

			if (items.Count == 0)
				return EmptyReader.Instance;
			
			if (items.Count == 1)
				return await GetReaderAsync($"FETCH ALL IN \"{items[0]}\";");
			
			// The batch joins the current transaction, because the cursors opened by the call
			// exist only inside it.
			NpgsqlBatch sql = new(Npgsql()) { Transaction = (NpgsqlTransaction?) Transaction };
			
			foreach (var cursor in items)
			{
				sql.BatchCommands.Add(new("FETCH ALL IN \"" + cursor + "\";"));
			}

			return await sql.ExecuteReaderAsync();
		}
		catch (Exception e)
		{
			FixConnection(e);
			throw;
		}
	}

	/// <summary>
	/// When standard_conforming_strings is on, or the query fails, quotes are escaped by doubling;
	/// when it is off, backslash escaping is used. Servers below 9 keep the engine's existing mode.
	/// </summary>
	void SetEscapeMode()
	{
		if (MajorVersion >= 9)
		{
			var (result, value) = ExecuteScalarSafe("show standard_conforming_strings;", 30);

			Engine.EscapeMode = result.Ok switch
			{
				false => QuoteEscape.Double,
				_ => value.ToNullableString().EqualsSimple("on") ? QuoteEscape.Double : QuoteEscape.Backslash
			};
		}
	}
}
