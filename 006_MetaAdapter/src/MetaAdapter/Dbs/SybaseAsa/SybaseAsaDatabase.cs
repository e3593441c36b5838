/*
 * Adapts the tool's generic database model to SQL Anywhere. Connect selects this database on the
 * server connection, opens it and records the server version, and the version then picks between
 * catalog query variants. The metadata readers build SQL against the catalog views, stream rows
 * through a reader, and attach columns, indexes, primary keys and foreign keys to tables looked up
 * by schema and name. The column and index readers share the isAseCompatible flag: on their first
 * failure they set it and run once more, which changes procFilter and so the generated SQL.
 * Commands, parameters and adapters are all built on the native SAConnection and join the current
 * transaction.
 */
using System.Data;
using System.Data.Common;
using System.Data.SqlTypes;
using Meta;
using Meta.Interfaces;
using Meta.Model;
using Sap.Data.SQLAnywhere;
using Util;
using Util.Extensions;
using Index = Meta.Model.Index;

using Constraint = Meta.Model.Constraint;

namespace MetaAdapter.Dbs.SybaseAsa;

/// <summary>
/// Also implements IDatabaseList, so an instance can enumerate the databases on its server through
/// GetDatabaseList.
/// </summary>
public class SybaseAsaDatabase : Database, IDatabaseList
{
    public SybaseAsaDatabase(Server parentServer, string name) : base(parentServer, name) { }

    /// <summary>
    /// Starts false and is set by the first failing column or index fetch. Nothing here resets it,
    /// so every later query on this object uses the null procFilter. Once it is true, a failure is
    /// rethrown instead of retried.
    /// </summary>
    protected bool isAseCompatible;

    /// <summary>
    /// Builds its own SybaseAsaServer from the connection info. Info is kept because
    /// GetDatabaseList clones it and DefaultSchema reads its user name.
    /// </summary>
    public SybaseAsaDatabase(ConnInfo info) : this(new SybaseAsaServer(info), info.Database)
    {
        Info = info;
    }

    /// <summary>
    /// Registers this engine's database and column factories under EngineType.SybaseAsa. Those
    /// registries only know the engine after this call.
    /// </summary>
    public static void Creator()
    {
        IDatabase.creators[EngineType.SybaseAsa] = info => new SybaseAsaDatabase(info);
        TableColumn.Creator[EngineType.SybaseAsa] = (engine, name) =>
            new SybaseAsaColumn(name, engine);
    }

    /// <summary>
    /// Tells the base class that the AllAtOnce fetches below can be used, and that table sizes can
    /// be read for all tables in one query.
    /// </summary>
    public override bool CanReadAllMetadataAtOnce => true;
    public override ApproximateTableSizesMode ApproximateTableSizesCapability => ApproximateTableSizesMode.AllTables;

    /// <summary>
    /// Every command and adapter here uses this connection. The cast throws InvalidCastException if
    /// the server connection is not an SAConnection.
    /// </summary>
    public SAConnection NativeConnection => (SAConnection)ParentServer.Connection.DbConnection;

    /// <summary>
    /// The database is chosen before Open, and SetVersion runs after Open because it reads
    /// ServerVersion from the live connection.
    /// </summary>
    public override void Connect()
    {
        ParentServer.Connection.UseDatabase(Name.Name);
        ParentServer.Connection.DbConnection.Open();
        SetVersion();
    }

    /// <summary>
    /// Any exception from the base disconnect is swallowed, so teardown, such as the final step of
    /// DropDatabase, never throws from here.
    /// </summary>
    public override void Disconnect()
    {
        try
        {
            base.Disconnect();
        }
        catch
        {
            // ignored
        }
    }

    public string DatabasesListSql
    {
        get
        {
            // For major version 9 and below, the named system databases are excluded. For example,
            // MajorVersion 10 gives an empty filter and returns every row of sys.sysdatabases.
            string dbnameFilter = MajorVersion <= 9
                ? "where db_name(number) not in ('master', 'model', 'tempdb', 'msdb', 'mssqlsystemresource')"
                : "";
            return $"select name from sys.sysdatabases {dbnameFilter}";
        }
    }

    public virtual IDatabaseList GetDatabase(ConnInfo connInfo)
    {
        return new SybaseAsaDatabase(connInfo);
    }

    /// <summary>
    /// The record `with` expression clears Database on a clone, so the listing connection is not
    /// bound to this database and Info itself is left unchanged.
    /// </summary>
    public Task<string[]> GetDatabaseList()
    {
        ConnInfo listInfo = Info.Clone() with { Database = null };
        return IDatabaseList.GetDatabaseList(GetDatabase(listInfo));
    }

    /// <summary>
    /// Connects if needed, switches to master, and then drops the database. Double quotes inside
    /// the name are doubled within the quoted identifier, so a"b becomes "a""b". It disconnects
    /// afterwards only if still connected.
    /// </summary>
    public override void DropDatabase()
    {
        if (!Connected)
            Connect();

        ExecuteSql("USE MASTER");
        ExecuteSql(@"DROP DATABASE """ + Name.Name.Replace("\"", "\"\"") + @""" ON EXISTING ERROR");

        if (Connected)
            Disconnect();
    }

    /// <summary>
    /// When not ASE-compatible, this text is spliced into the column, index and primary key SQL. In
    /// ASE-compatible mode it is null, and interpolation inserts nothing.
    /// </summary>
    private string procFilter => isAseCompatible ? null : "where schemas.system_view = 'CATALOG'";

    /// <summary>
    /// The login name upper-cased with invariant culture: user dba gives DBA.
    /// </summary>
    public override string DefaultSchema => Info.Username.ToUpperInvariant();

    public override void FetchSchemas() => FetchSchemas("""
		select schemas.schema_name
		from sys.sysschema schemas join sys.sysuserauth users on schemas.auth_user_id = users.user_id
		""");

    /// <summary>
    /// The schema name is inlined through Expanded rather than sent as a parameter.
    /// </summary>
    public override string SchemaSql(string schemaName) =>
        "select 1 from sysschema where schema_name = " + Expanded(schemaName);

    /// <summary>
    /// Checks the SchemaNames already held in memory, not the database, so it reflects only what
    /// the last FetchSchemas read.
    /// </summary>
    public override bool SchemaExists(string schemaName) =>
        SchemaNames.Any(a => a.EqualsSimple(schemaName));

    /// <summary>
    /// Returns a leading where clause, and callers append further conditions with "and", so it must
    /// come first. For example, GetSchemaFilter("creator") gives: where creator not in
    /// ('SYS','dbo').
    /// </summary>
    protected static string GetSchemaFilter(string columnName) =>
        "where " + columnName + " not in ('SYS','dbo')";

    public override void FetchTables(bool includeViews)
    {
        // The owner literal used in the query depends on includeViews.
        string ownerName = includeViews ? "ARC_ABOR" : "ABOR_USER";
        string sql = $"""
			--declare @user_filter varchar(20) = 'KING'
			select base.name, base.object_type, base.object_id, conversion.java_type, owner.user_name
				--, base."column"
			from sa.systable base
				inner join sa.sysarticlecol conversion on base.object_id = conversion.reftable_object_id
				inner join sa.sysuser owner on base.creator = owner."user_id"
			{GetSchemaFilter("owner.user_name")}
				and owner.user_name = '{ownerName}'
				and base.object_type in (NULL, 'PUBLICATION')
			--	and 'BASE TABLE' = case when @user_filter = '' or owner.user_name = @user_filter then 'BASE TABLE' else NULL end
			""";
        FetchTables(sql, false);
    }

    public override Task<(bool Success, TableSizeInformation[] Sizes)> GetApproximateTableSizesAsync(
        QualifiedName[] tableNames = null)
    {
        // Version 9 and older join the table rows on object_id; later versions join on
        // table_object_id. The version is read from ParentServer here.
        var context = ParentServer.MajorVersion <= 9
            ? "sa.sysobject base join sa.systable table_part on base.object_id = table_part.object_id"
            : "sa.sysobject base join sa.systable table_part on base.object_id = table_part.table_object_id";

        // Rows are grouped by base.name, so counts, row counts and pages from every joined table
        // row with the same name are summed into one result. tableNames goes to GetTableFilterSql
        // with NAME and USER_NAME as the column names.
        string sql = $"""
			select base.name, null creator, sum(table_part.count) estimate
				, sum(table_part.eliminated) eliminated
				, sum(table_part.row_count) row_count, sum(table_part.page_count) size_mb
			from {context}
			{GetSchemaFilter("creator")}
				{GetTableFilterSql(tableNames, "NAME", "USER_NAME")}
			group by base.name
			""";
        return GetApproximateTableSizesAsync(sql, false);
    }

    public override Table NewTable(QualifiedName name) => new SybaseAsaTable(name, this);

    public override string DropTableDdl(QualifiedName tableName) =>
        "DROP TABLE IF EXISTS " + Expanded(tableName) + " CASCADE";


    /// <summary>
    /// A null tableName selects the columns of every table outside SYS and dbo. Otherwise
    /// SqlCondition narrows the query by user_name and name. The ordering by column_id makes each
    /// table receive its columns in catalog order.
    /// </summary>
    private string ColumnsSql(QualifiedName tableName) => $"""
		select owner.user_name
			, table_part.name table_name
			, base.name, base.nulls, base.domain attribute
			, base.width, base."width(p)" precision, base.scale, base.remarks default_value
			{procFilter}
		from sa.syscolumn base
			inner join sa.sysarticlecol conversion on base.domain_id = conversion.join_id
			inner join sa.sysobject type on conversion.reftable_object_id = type.object_id
			inner join sa.systable owner on type.object_id = owner.object_id
			inner join sa.systable table_part on base.table_id = table_part.table_id
		{GetSchemaFilter("user_name")}
			{(tableName is null ? null : "and " + tableName.SqlCondition(Engine, "user_name", "name"))}
		order by owner.user_name, table_part.name, base.column_id
		""";

    public override void FetchSingleTableColumns(Table table, bool includeViews)
    {
        // Clearing first means a retry after a failure starts again from an empty column list
        // instead of adding duplicates of the columns already added.
        table.ClearColumns();

        string sql = ColumnsSql(table.Name);

        try
        {
            using IDataReader rdr = GetReader(sql, 30);
            while (rdr.Read())
                DefineColumn(rdr, table);
        }
        catch
        {
            // Any exception, including one raised while mapping a row, triggers a single retry
            // with the flag set. A second failure is rethrown.
            if (!isAseCompatible)
            {
                isAseCompatible = true;
                FetchSingleTableColumns(table, includeViews);
            }
            else
                throw;
        }
    }

    public override void FetchAllTableColumnsAtOnce()
    {
        // Every known table is cleared up front. Rows whose table FindTable does not supply are
        // then dropped by DefineColumn's null check.
        Tables.ForEach(tbl => tbl.ClearColumns());

        string sql = ColumnsSql(null);

        try
        {
            using IDataReader rdr = GetReader(sql, 30);
            while (rdr.Read())
            {
                string schemaName = rdr["user_name"].ToString();
                string tableName = rdr["table_name"].ToString();
                Table tbl = FindTable(schemaName, tableName);
                DefineColumn(rdr, tbl);
            }
        }
        catch
        {
            if (!isAseCompatible)
            {
                isAseCompatible = true;
                FetchAllTableColumnsAtOnce();
            }
            else
                throw;
        }
    }

    /// <summary>
    /// Maps one catalog row onto a new column of the table. Nullability "NO" means NOT NULL, and
    /// any other value, including null, leaves the column nullable.
    /// </summary>
    protected void DefineColumn(IDataReader rdr, Table table)
    {
        if (table is null)
            return;

        TableColumn c;
        string columnName = rdr["name"].ToString();
        string nullability = rdr["nulls"].ToNullableString();
        string javaType = rdr["attribute"].ToNullableString();
        string defaultValue;

        int? precision = rdr["precision"].ToNullableInteger();
        int? scale = rdr["scale"].ToNullableInteger();
        string ownerColName = rdr["default_value"].ToNullableString();

        c = table.AddColumn(columnName);
        c.NotNull = nullability == "NO";

        // Precision and scale are assigned after ParseTypeName, so they override whatever the type
        // parse set. A missing value becomes -1.
        c.ParseTypeName(javaType);
        c.DataType.Precision = precision ?? -1;
        c.DataType.Scale = scale ?? -1;

        // The default is parsed from the value read into ownerColName. If that value equals
        // AUTOINC, the parsed default is cleared and the column is marked incrementing instead.
        defaultValue = Util.Helper.TrimWrappingBrackets(ownerColName);
        c.Default = Engine.ParseDefaultValue(defaultValue, c.DataType.ColumnType);
        if (ownerColName.EqualsSimple("AUTOINC"))
        {
            c.Default.Clear();
            c.Incrementing = true;
        }
    }

    public override void FetchSingleTableIndexes(Table table)
    {
        table.ClearIndexes();

        try
        {
            string sql = FetchIndexesSql(table.Name);

            using (IDataReader rdr = GetReader(sql, 30))
                while (rdr.Read())
                    DefineIndex(rdr, table);


            // From version 9 on, a table that got no primary index from the constraint rows has
            // one built from the index column query.
            if (MajorVersion >= 9 && !table.Indexes.AnySimple(a => a.IsPrimary))
            {
                sql = FetchPrimaryKeySql(table.Name);

                var columnNames = new List<string>();

                using (IDataReader rdr = GetReader(sql, 30))
                    while (rdr.Read())
                    {
                        string columnName = rdr["column_name"].ToString();
                        columnNames.Add(columnName);
                    }

                // AddPrimaryKey does nothing if the query returned no columns.
                AddPrimaryKey(table, columnNames);
            }
        }
        catch
        {
            if (!isAseCompatible)
            {
                isAseCompatible = true;
                FetchSingleTableIndexes(table);
            }
            else
                throw;
        }
    }

    public override void FetchAllIndexesAtOnce()
    {
        Tables.ForEach(a => a.ClearIndexes());

        try
        {
            string sql = FetchIndexesSql(null);
            using (IDataReader rdr = GetReader(sql, 30))
                while (rdr.Read())
                {
                    string schemaName = rdr["user_name"].ToString();
                    string tableName = rdr["table_name"].ToString();
                    Table tbl = FindTable(schemaName, tableName);
                    DefineIndex(rdr, tbl);
                }

            // Below version 9, only the constraint-based indexes are loaded.
            if (MajorVersion < 9)
                return;

            sql = FetchPrimaryKeySql(null);
            using (IDataReader rdr = GetReader(sql, 30))
            {
                Table table = null;
                string indexKey = null;
                string indexKeyName = null;

                var columnNames = new List<string>();
                // Rows arrive sorted by owner and table. Columns are collected until the pair
                // changes, then flushed to the previous table. For example, rows (A,T1,c1),
                // (A,T1,c2), (A,T2,c3) give T1 the key c1,c2 when T2 appears, and give T2 the key
                // c3 after the loop. The first flush has a null table and so does nothing.
                while (rdr.Read())
                {
                    string schemaName = rdr["user_name"].ToString();
                    string tableName = rdr["table_name"].ToString();

                    string columnName = rdr["column_name"].ToString();

                    if (indexKey != schemaName || indexKeyName != tableName)
                    {
                        indexKey = schemaName;
                        indexKeyName = tableName;
                        AddPrimaryKey(table, columnNames);

                        table = FindTable(schemaName, tableName);
                        // The list is cleared only after AddPrimaryKey has copied its names into
                        // the index, so reusing the list is harmless.
                        columnNames.Clear();
                    }

                    columnNames.Add(columnName);
                }

                // Flushes the last group, which no key change follows.
                AddPrimaryKey(table, columnNames);
            }
        }
        catch
        {
            if (!isAseCompatible)
            {
                isAseCompatible = true;
                FetchAllIndexesAtOnce();
            }
            else
                throw;
        }
    }

    protected string FetchIndexesSql(QualifiedName tableName = null) => $"""
		select owner.user_name, table_part.name table_name, base.constraint_name, base.constraint_type
			, base.constraint "definition"
		from sa.sysconstraint base
			inner join sa.systable table_part on base.table_object_id = table_part.object_id
			inner join sa.systable owner on table_part.creator = owner.user_id
			{procFilter}
		{GetSchemaFilter("user_name")}
			{(tableName is null ? null : "and " + tableName.SqlCondition(Engine, "user_name", "table_name"))}
		order by owner.user_name, table_part.name, base.constraint_id
		""";

    private string FetchPrimaryKeySql(QualifiedName tableName = null) => $"""
		select owner.user_name, table_part.name table_name, index_col.column_name, index_col.sequence
		from sa.sysidx base
			inner join sa.sysidxcol index_col on base.table_object_id = index_col.table_object_id
				and base.index_id = index_col.index_id
			inner join sa.systable table_part on index_col.table_object_id = table_part.object_id
			inner join sa.systable owner on table_part.creator = owner.user_id
			{procFilter}
		{GetSchemaFilter("user_name")}
			--and base.index_category = 1
			{(tableName is null ? null : "and " + tableName.SqlCondition(Engine, "user_name", "table_name"))}
				and also_created = index_id
		order by owner.user_name, table_part.name, index_col.sequence
		""";

    /// <summary>
    /// Builds an index from a comma-separated definition. A piece with one word is an ascending
    /// column. Otherwise the second word is compared with the resolved direction text: a match
    /// means ascending, and anything else means descending.
    /// </summary>
    protected static void DefineIndex(IDataRecord record, Table table)
    {
        if (table is null)
            return;

        string indexName = record["constraint_name"].ToString();
        string indexTypeName = record["constraint_type"].ToNullableString();
        string definition = record["definition"].ToString();

        IndexType indexType = ToIndexType(indexTypeName);
        Index index = table.AddIndex(indexName, indexType);
        foreach (string column in definition.SplitSimple(','))
        {
            string[] words = column.Split(' ');
            if (words.Length == 1)
                index.AddColumn(words[0], Index.IndexDirection.Ascending);
            else
            {
                Index.IndexDirection direction = words[1] == StringResolver.GetString(1332316083)
                    ? Index.IndexDirection.Ascending
                    : Index.IndexDirection.Descending;
                index.AddColumn(words[0], direction);
            }
        }
    }

    /// <summary>
    /// Does nothing for a null table, an empty column list, or a table that already has a primary
    /// index. The index name is resolved prefix text followed by the table's identifier string.
    /// </summary>
    private static void AddPrimaryKey(Table table, List<string> columnNames)
    {
        if (table is null || columnNames.Count == 0 || table.Indexes.AnySimple(a => a.IsPrimary))
            return;

        string indexName = StringResolver.GetString(1332473360) + table.Name.ToIdentifierString();
        Index index = table.AddIndex(indexName, IndexType.Primary);
        foreach (string columnName in columnNames)
            index.AddColumn(columnName);
    }

    public override TableIndexInfo[] FetchAllIndexes()
    {
        // The query is assembled from resolved text around procFilter and the schema filter, so it
        // follows the same ASE-compatible switch.
        string sql = StringResolver.GetString(1332378303) + procFilter + StringResolver.GetString(1332378396)
            + GetSchemaFilter("user_name") + StringResolver.GetString(1332378429);
        return FetchAllIndexes(sql);
    }

    public override string DropIndexDdl(Index index)
    {
        // Only primary keys get engine-specific DDL. Other indexes use the base implementation.
        if (!index.IsPrimary)
            return base.DropIndexDdl(index);

        return StringResolver.GetString(1332314960) + Expanded(index.TableName) + StringResolver.GetString(1332247838);
    }


    private string ConstraintsSql(QualifiedName tableName) => $"""
		select owner.user_name, table_part.name table_name, base.constraint_name, base.constraint_type
			, base.constraint "definition"
			, reference_owner.user_name reference_user_name, reference_part.name reference_table_name
			{(ParentServer.MajorVersion <= 9 ? StringResolver.GetString(1332378499) : StringResolver.GetString(1332378510))}
		from sa.sysconstraint base
			inner join sa.systable table_part on base.table_object_id = table_part.object_id
			inner join sa.systable owner on table_part.creator = owner.user_id
			left join sa.systable reference_part on base.foreign_table_id = reference_part.table_id
			left join sa.systable reference_owner on reference_part.creator = reference_owner.user_id
		{GetSchemaFilter("user_name")} and base.constraint_type not in ('SYS','dbo')
			{(tableName is null ? null : "and " + tableName.SqlCondition(Engine, "user_name", "table_name"))}
		order by owner.user_name, table_part.name, base.index_id
		""";

    public override void FetchSingleTableConstraints(Table table)
    {
        // Unlike the column and index fetches, there is no ASE-compatible retry here, so a query
        // error propagates immediately.
        table.ClearConstraints();

        string sql = ConstraintsSql(table.Name);
        using IDataReader rdr = GetReader(sql, 30);
        while (rdr.Read())
            DefineConstraint(rdr, table);
    }

    public override void FetchAllConstraintsAtOnce()
    {
        Tables.ForEach(a => a.ClearConstraints());

        string sql = ConstraintsSql(null);
        using IDataReader rdr = GetReader(sql, 30);
        while (rdr.Read())
        {
            // In the bulk fetch, the target table is looked up by the owner and table columns of
            // each row.
            string schemaName = rdr["user_name"].ToString();
            string tableName = rdr["table_name"].ToString();

            Table table = FindTable(schemaName, tableName);
            DefineConstraint(rdr, table);
        }
    }


    private static void DefineConstraint(IDataRecord rdr, Table table)
    {
        if (table is null)
            return;

        // Every row first clears the constraints on all columns of the table.
        table.Columns.ForEach(a => a.ClearConstraints());
        string schemaName = rdr["reference_user_name"].ToNullableString();
        string tableName = rdr["reference_table_name"].ToNullableString();
        string columnNames = rdr["definition"].ToNullableString();
        string updateAction = rdr["updaterule"].ToNullableString();
        string deleteAction = rdr["deleterule"].ToNullableString();

        // The name counts existing constraints plus one. With two already present on DBA.ORDERS,
        // the new one is _DBA_ORDERS_3. Update and delete rules map through ToForeignKeyAction.
        Constraint c = table.AddConstraint(GenerateConstraintName(table.Name, table.Constraints.Count() + 1));
        c.Type = ConstraintType.ForeignKey;
        c.ForeignTableName = new QualifiedName(schemaName, tableName);
        c.UpdateAction = ToForeignKeyAction(updateAction);
        c.DeleteAction = ToForeignKeyAction(deleteAction);

        // Each comma-separated piece is split on REFERENCES into a local column and a referenced
        // column, both trimmed. For example, "cust_id REFERENCES id" becomes the pair (cust_id,
        // id). A piece without REFERENCES makes words[1] throw IndexOutOfRangeException.
        foreach (string columns in columnNames.Split(','))
        {
            string[] words = columns.Split(new[] { "REFERENCES" }, StringSplitOptions.None);
            c.AddFkColumn(words[0].Trim(), words[1].Trim());
        }
    }

    public override TableFkInfo[] FetchAllForeignKeys()
    {
        string sql = $"""
            select owner.user_name, table_part.name table_name, base.constraint_name
            	, reference_owner.user_name reference_user_name, reference_part.name reference_table_name
            	, base.constraint "definition"
            from sa.sysconstraint base
            	inner join sa.systable table_part on base.table_object_id = table_part.object_id
            	inner join sa.systable owner on table_part.creator = owner.user_id
            	inner join sa.systable reference_part on base.foreign_table_id = reference_part.table_id
            	inner join sa.systable reference_owner on reference_part.creator = reference_owner.user_id
            {GetSchemaFilter("user_name")}
            	
            	-- removing schema filter may be accepatable, so vacca mixta is supported
            	and base.constraint_type not in ('SYS','dbo')
            	and base.constraint_type = 'FK'
            	-- and name is null
            order by owner.user_name, table_part.name, base.index_id
            """;
        FkInfos.Clear();
        // The counter restarts at 1 for each table, so each table's keys are numbered from 1.
        int i = 1;
        string lastSchemaName = null;
        string lastTableName = null;
        using IDataReader rdr = GetReader(sql, 0);
        while (rdr.Read())
        {
            string schemaName = rdr["user_name"].ToString();
            string tblName = rdr["table_name"].ToString();
            if (schemaName != lastSchemaName || tblName != lastTableName)
            {
                lastSchemaName = schemaName;
                lastTableName = tblName;
                i = 1;
            }

            var tableName = new QualifiedName(schemaName, tblName);
            var foreignTableName =
                new QualifiedName(rdr["reference_user_name"].ToString(), rdr["reference_table_name"].ToString());

            var constraintName = new QualifiedName(GenerateConstraintName(tableName, i), NameComparisonMode);
            FkInfos.Add(new TableFkInfo
                { ConstraintName = constraintName, TableName = tableName, ForeignTableName = foreignTableName });

            i++;
        }

        var result = FkInfos.ToArray();
        return result;
    }

    /// <summary>
    /// Builds an underscore-prefixed name from the upper-cased schema, table and number. For
    /// example, (dba.orders, 2) gives _DBA_ORDERS_2.
    /// </summary>
    private static string GenerateConstraintName(QualifiedName tableName, int i) =>
        "_" + tableName.Parent.ToUpperInvariant() + "_" + tableName.Name.ToUpperInvariant() + "_" + i;

    public override DbCommandBuilder GetCommandBuilder(DbDataAdapter adapter) =>
        new SACommandBuilder((SADataAdapter)adapter);

    /// <summary>
    /// Commands join the current transaction through a cast to SATransaction. A null transaction
    /// stays null, while a transaction of another provider type throws InvalidCastException.
    /// </summary>
    public override DbCommand GetCommand(string sql, int timeout = 30)
    {
        return new SACommand(sql, NativeConnection)
            { Transaction = (SATransaction)Transaction, CommandTimeout = timeout };
    }

    public override DbParameter GetParameter(CommandParameter parameter)
    {
        return new SAParameter(parameter.Name, parameter.Value);
    }

    /// <summary>
    /// The index is ignored, and every parameter gets the same placeholder text.
    /// </summary>
    public override string ParameterPlaceholder(int index)
    {
        return StringResolver.GetString(1332245327);
    }

    public override string SqlToRunBeforeLoad(QualifiedName tableName, IEnumerable<TableColumn> columns)
    {
        // Load preparation truncates the target table, followed by resolved suffix text.
        return "TRUNCATE TABLE " + Expanded(tableName) + StringResolver.GetString(1332379615);
    }

    public override LoadMode OptimalLoadMode(IEnumerable<ColumnDataType> dataTypes)
    {
        // Single-row value inserts are used whatever the column types are.
        return LoadMode.SingleRowValues;
    }

    public override int ExecuteSql(string sqlCommand, int timeout = 30)
    {
        // Returns the affected-row count reported by ExecuteNonQuery.
        using var command = GetCommand(sqlCommand, timeout);
        return command.ExecuteNonQuery();
    }

    public override DbDataAdapter GetAdapter(string sql)
    {
        return new SADataAdapter(sql, NativeConnection);
    }

    protected override DbParameter GetParameter(string name, ParameterDirection direction,
        ColumnType dataType, int size)
    {
        // The column type is mapped through ToSADbType, and the size is passed straight to the
        // provider parameter.
        return new SAParameter(name, ToSADbType(dataType), size) { Direction = direction };
    }

    /// <summary>
    /// Splits the server version on dots. The second part becomes MinorVersion and the third
    /// becomes BuildVersion, and MajorVersion is not set here. "17.0.10.1234" gives minor 0 and
    /// build 10. A null version sets nothing, and a non-numeric part throws FormatException.
    /// </summary>
    private void SetVersion()
    {
        ParentServer.Version = NativeConnection.ServerVersion;
        string[] versionParts = ParentServer.Version?.Split('.') ?? [];
        if (versionParts.Length >= 2)
            ParentServer.MinorVersion = Convert.ToInt32(versionParts[1]);
        if (versionParts.Length >= 3)
            ParentServer.BuildVersion = Convert.ToInt32(versionParts[2]);
    }

    internal static IndexType ToIndexType(string indexTypeName)
    {
        // Any type text starting with UNIQUE is unique. Exactly PRIMARY KEY is primary, and
        // everything else is a standard index.
        if (indexTypeName.StartsWithSimple("UNIQUE"))
            return IndexType.Unique;
        return indexTypeName.EqualsSimple("PRIMARY KEY") ? IndexType.Primary : IndexType.Standard;
    }

    /// <summary>
    /// Matching is exact and case-sensitive. Null, or any text not listed, maps to NoAction.
    /// </summary>
    internal static ForeignKeyAction ToForeignKeyAction(string action) => action switch
    {
        "CASCADE" => ForeignKeyAction.Cascade,
        "SET DEFAULT" => ForeignKeyAction.SetDefault,
        "SET NULL" => ForeignKeyAction.SetNull,
        "RESTRICT" => ForeignKeyAction.Restrict,
        _ => ForeignKeyAction.NoAction
    };

    /// <summary>
    /// The switch has no default arm, so a ColumnType that is not listed throws
    /// SwitchExpressionException. Several types are widened: interval-like types go to Float, GUID
    /// and row ids to VarChar, and both timestamp kinds to DateTime.
    /// </summary>
    internal static SADbType ToSADbType(ColumnType type) => type switch
    {
        ColumnType.I1 => SADbType.SmallInt,
        ColumnType.UI1 or ColumnType.I2 => SADbType.SmallInt,
        ColumnType.UI2 or ColumnType.I3 or ColumnType.UI3 or ColumnType.I4 or ColumnType.YEAR => SADbType.Integer,
        ColumnType.UI4 or ColumnType.I8 or ColumnType.UI8 => SADbType.BigInt,
        ColumnType.FLOAT or ColumnType.DOUBLE or ColumnType.TIMESPAN or ColumnType.INTERVAL => SADbType.Float,
        ColumnType.DECIMAL => SADbType.Decimal,
        ColumnType.MONEY_FRAC4 or ColumnType.MONEY_FRAC2 or ColumnType.SMALLMONEY_mssql => SADbType.Money,
        ColumnType.DATE => SADbType.Date,
        ColumnType.DATETIME or ColumnType.DATETIME2_mssql or ColumnType.SMALLDATETIME_mssql => SADbType.DateTime,
        ColumnType.TIME => SADbType.Time,
        ColumnType.TIMESTAMP or ColumnType.TIMESTAMP_BIN => SADbType.DateTime,
        ColumnType.CHAR or ColumnType.VARCHARMAX_mssql or ColumnType.TEXT or ColumnType.XML or ColumnType.LONG_ora
            => SADbType.Text,
        ColumnType.NCHAR => SADbType.NChar,
        ColumnType.NVARCHARMAX_mssql or ColumnType.NTEXT => SADbType.NText,
        ColumnType.VARCHAR or ColumnType.GUID or ColumnType.ROWID_ora or ColumnType.UROWID_ora => SADbType.VarChar,
        ColumnType.NVARCHAR => SADbType.NVarChar,
        ColumnType.BIT or ColumnType.BOOLEAN => SADbType.Bit,
        ColumnType.BINARY or ColumnType.VARBINARY or ColumnType.IMAGE_mssql or ColumnType.BLOB or ColumnType.RAW_ora or ColumnType.LONG_RAW_ora
            => SADbType.Binary
    };
}
