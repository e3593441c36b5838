/*
 * The SQLite adapter that 003's LogDatabase and Creator.NewDatabase(EngineType.SQLite)
 * create. The database is the file that ConnInfo.Database names. Tables and views come from
 * sqlite_master; columns, indexes and foreign keys from the table_info, index_list, index_info and
 * foreign_key_list pragmas. Rows are loaded with multi-row INSERT statements; Microsoft.Data.Sqlite
 * has no data adapter, so GetAdapter and GetCommandBuilder say so.
 */
using System.Data;
using System.Data.Common;
using Meta;
using Meta.Engines;
using Meta.Interfaces;
using Meta.Model;
using Microsoft.Data.Sqlite;
using Constraint = Meta.Model.Constraint;

namespace MetaAdapter.Dbs.Sqlite;

public class SqliteDatabase : Database
{
    /// <summary>
    /// Builds its own SqliteServer from the same info and takes info.Database as the name; Info is
    /// set only after the chained constructor has run.
    /// </summary>
    public SqliteDatabase(ConnInfo info) : this(new SqliteServer(info), info.Database)
    {
        Info = info;
    }

    public SqliteDatabase(Server parentServer, string? name) : base(parentServer, name)
    {
    }

    /// <summary>Registers the SQLite factories under EngineType.SQLite.</summary>
    public static void Creator()
    {
        // Both registrations assign through the indexer, so calling Creator again replaces the
        // factories instead of throwing on a duplicate key.
        IDatabase.creators[EngineType.SQLite] = info => new SqliteDatabase(info);
        TableColumn.Creator[EngineType.SQLite] = (engine, name) => new SqliteColumn(name, engine);
    }

    /// <summary>
    /// The cast needs the server's connection to be a SqliteConnection; any other provider
    /// connection throws InvalidCastException here.
    /// </summary>
    public SqliteConnection NativeSqlite => (SqliteConnection)ParentServer.Connection.DbConnection;

    public override void Connect()
    {
        // Connect has to run first, because every command built by GetCommand runs on this same
        // connection; IsUnicode is set to true whatever the file holds.
        ParentServer.Connection.DbConnection.Open();
        ParentServer.Version = NativeSqlite.ServerVersion;
        IsUnicode = true;
    }

    /// <summary>
    /// The command joins Transaction only when it is a SqliteTransaction; null or any other
    /// transaction type gives null, so the command runs outside it.
    /// </summary>
    public override DbCommand GetCommand(string sql, int timeout = 30) =>
        new SqliteCommand(sql, NativeSqlite, Transaction as SqliteTransaction) { CommandTimeout = timeout };

    public override DbParameter GetParameter(CommandParameter parameter) =>
        new SqliteParameter(parameter.Name, parameter.Value ?? DBNull.Value);

    /// <summary>
    /// The value starts as null; dataType is not used, and only direction and size are carried
    /// over.
    /// </summary>
    protected override DbParameter GetParameter(string name, ParameterDirection direction, ColumnType dataType, int size) =>
        new SqliteParameter(name, null) { Direction = direction, Size = size };

    public override DbCommandBuilder GetCommandBuilder(DbDataAdapter adapter) =>
        throw new NotSupportedException("SQLite has no command builder");

    public override DbDataAdapter GetAdapter(string sql) => throw new NotSupportedException("SQLite has no data adapter");

    public override Table NewTable(QualifiedName name) => new SqliteTable(name, this);

    public override void FetchTables(bool includeViews)
    {
        // The ESCAPE clause makes '_' literal, so only names starting with "sqlite_" (internal
        // tables such as sqlite_sequence) are skipped; without it "sqlitexdata" would be dropped
        // as well, since an unescaped '_' matches any character.
        var types = includeViews ? "'table', 'view'" : "'table'";
        ProcessRecordsSafe($"SELECT name FROM sqlite_master WHERE type IN ({types}) AND name NOT LIKE 'sqlite\\_%' ESCAPE '\\' ORDER BY name",
            record => AddTable(new QualifiedName(record.GetString(0))));
    }

    public override void FetchSingleTableColumns(Table table, bool includeViews)
    {
        var parameters = new[] { new CommandParameter("$name", table.Name.Name, ColumnType.NVARCHAR) };
        // The table's CREATE text is read only to look for AUTOINCREMENT; a missing row or a null
        // sql gives an empty string, so nothing is marked incrementing.
        var sql = ExecuteScalar("SELECT sql FROM sqlite_master WHERE name = $name", parameters)?.ToString() ?? string.Empty;
        var autoIncrement = sql.Contains("AUTOINCREMENT", StringComparison.OrdinalIgnoreCase);
        // Clearing first keeps a repeated fetch from adding every column twice.
        table.ClearColumns();
        Each("SELECT name, type, \"notnull\", dflt_value, pk FROM pragma_table_info($name)", parameters, record =>
        {
            var column = table.AddColumn(record.GetString(0));
            column.ParseTypeNameExt(record.IsDBNull(1) ? string.Empty : record.GetString(1));
            // SQLite's pragma leaves key columns nullable unless declared NOT NULL; a key's columns are not null
            column.NotNull = record.GetInt64(2) != 0 || record.GetInt64(4) > 0;
            // A null dflt_value means the column has no default.
            if (!record.IsDBNull(3))
                column.Default = Engine.ParseDefaultValue(record.GetString(3), column.DataType.ColumnType);
            var pk = record.GetInt64(4);
            if (pk > 0)
            {
                table.GetOrAddPrimaryKey(Meta.Model.Index.GetDefaultName(table.Name)).AddColumn(column.Name);
                // Incrementing needs both AUTOINCREMENT somewhere in the CREATE text and a column
                // type mapped to I8.
                column.Incrementing = autoIncrement && column.DataType.ColumnType == ColumnType.I8;
            }
        });
    }

    public override void FetchSingleTableIndexes(Table table)
    {
        var parameters = new[] { new CommandParameter("$name", table.Name.Name, ColumnType.NVARCHAR) };
        // Index rows are collected first, so each per-index query runs after the index-list reader
        // has been disposed by Each.
        var indexes = new List<(string Name, bool Unique, string Origin)>();
        Each("SELECT name, \"unique\", origin FROM pragma_index_list($name)", parameters,
            record => indexes.Add((record.GetString(0), record.GetInt64(1) != 0, record.GetString(2))));
        foreach (var (name, unique, origin) in indexes)
        {
            if (origin == "pk") continue; // the primary key comes with the columns
            var index = table.AddIndex(name, unique ? IndexType.Unique : IndexType.Standard);
            // key = 1 keeps the index's own columns and leaves out the extra rowid columns that
            // index_xinfo also lists; seqno keeps the key order.
            Each("SELECT name, \"desc\" FROM pragma_index_xinfo($index) WHERE key = 1 ORDER BY seqno",
                [new CommandParameter("$index", name, ColumnType.NVARCHAR)],
                record => index.AddColumn(record.GetString(0),
                    record.GetInt64(1) != 0 ? Meta.Model.Index.IndexDirection.Descending : Meta.Model.Index.IndexDirection.Ascending));
        }
    }

    public override void FetchSingleTableConstraints(Table table)
    {
        var parameters = new[] { new CommandParameter("$name", table.Name.Name, ColumnType.NVARCHAR) };
        // Rows are ordered by id and then seq, so all rows of a multi-column foreign key land on
        // one Constraint, keyed by its id.
        var constraints = new Dictionary<long, Constraint>();
        Each("SELECT id, \"table\", \"from\", \"to\", on_update, on_delete FROM pragma_foreign_key_list($name) ORDER BY id, seq", parameters, record =>
        {
            var id = record.GetInt64(0);
            if (!constraints.TryGetValue(id, out var fk))
            {
                // The name is made up from table and id: the first key of table orders (id 0)
                // becomes fk_orders_0. Update and delete actions come from the first row of each
                // id.
                fk = new Constraint($"fk_{table.Name.Name}_{id}", table.Name, ConstraintType.ForeignKey)
                {
                    ForeignTableName = new QualifiedName(record.GetString(1)),
                    UpdateAction = Constraint.ParseForeignKeyAction(record.GetString(4)),
                    DeleteAction = Constraint.ParseForeignKeyAction(record.GetString(5))
                };
                constraints[id] = fk;
                table.AddConstraint(fk);
            }
            if (record.IsDBNull(3)) fk.AddColumns(record.GetString(2)); // refers to the primary key
            else fk.AddFkColumn(record.GetString(2), record.GetString(3));
        });
    }

    private void Each(string sql, CommandParameter[] parameters, Action<IDataRecord> action)
    {
        // Each opens a reader with a 30-second timeout, runs the action once per row and disposes
        // the reader when the loop ends or the action throws.
        using var reader = GetReader(sql, 30, parameters);
        while (reader.Read()) action(reader);
    }

    /// <summary>
    /// Every set of column types gets multi-row VALUES inserts.
    /// </summary>
    public override LoadMode OptimalLoadMode(IEnumerable<ColumnDataType> dataTypes) => LoadMode.MultiRowValues;
}
