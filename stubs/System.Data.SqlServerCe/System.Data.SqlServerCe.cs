// Stand-in for System.Data.SqlServerCe (SQL Server Compact, Windows-only), which no registry serves.
// It holds only the classes and members that 006_MetaAdapter calls (Dbs/SqlServerCe: SqlCeConn.cs,
// SqlCeDatabase.cs), written from those calls. No SQL Server Compact engine can be had on this
// machine, so a connection opens nothing: Open (and OpenAsync) throws, saying so, and whatever needs
// an open connection (commands, transactions) throws too. Creating a database file (SqlCeEngine),
// which needs the engine, throws as well.
using System.Collections;
using System.Data;
using System.Data.Common;
using System.Diagnostics.CodeAnalysis;

namespace System.Data.SqlServerCe;

/// <summary>A connection that opens nothing: there is no SQL Server Compact engine here.</summary>
public class SqlCeConnection : DbConnection
{
    internal const string NoServer =
        "No SQL Server Compact engine is here: System.Data.SqlServerCe is a stand-in on this machine, so a connection opens nothing.";

    private string connectionString;

    public SqlCeConnection(string connectionString) => this.connectionString = connectionString ?? string.Empty;

    /// <summary>Kept as given; it is read only when the connection opens, which it never does.</summary>
    [AllowNull]
    public override string ConnectionString
    {
        get => connectionString;
        set => connectionString = value ?? string.Empty;
    }

    public override string Database => string.Empty;

    public override string DataSource => string.Empty;

    public override string ServerVersion => throw NotOpen();

    public override ConnectionState State => ConnectionState.Closed;

    /// <summary>Always throws, saying why (NoServer); OpenAsync returns the same failure.</summary>
    public override void Open() => throw new InvalidOperationException(NoServer);

    public override void Close() { }

    public override void ChangeDatabase(string databaseName) => throw NotOpen();

    protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel) => throw NotOpen();

    protected override DbCommand CreateDbCommand() => new SqlCeCommand(string.Empty, this);

    /// <summary>What every call that needs an open connection throws.</summary>
    internal static InvalidOperationException NotOpen() => new("The connection is not open. " + NoServer);
}

/// <summary>A command; running it needs an open connection, so every Execute throws.</summary>
public class SqlCeCommand : DbCommand
{
    public SqlCeCommand(string commandText) => CommandText = commandText;

    public SqlCeCommand(string commandText, SqlCeConnection? connection)
    {
        CommandText = commandText;
        Connection = connection;
    }

    [AllowNull]
    public override string CommandText { get; set; } = string.Empty;

    public override int CommandTimeout { get; set; } = 30;

    public override CommandType CommandType { get; set; } = CommandType.Text;

    public override bool DesignTimeVisible { get; set; }

    public override UpdateRowSource UpdatedRowSource { get; set; }

    protected override DbConnection? DbConnection { get; set; }

    protected override DbTransaction? DbTransaction { get; set; }

    protected override DbParameterCollection DbParameterCollection { get; } = new SqlCeParameterCollection();

    public override void Cancel() { }

    public override void Prepare() => throw SqlCeConnection.NotOpen();

    public override int ExecuteNonQuery() => throw SqlCeConnection.NotOpen();

    public override object? ExecuteScalar() => throw SqlCeConnection.NotOpen();

    protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior) => throw SqlCeConnection.NotOpen();

    protected override DbParameter CreateDbParameter() => new SqlCeParameter();
}

public class SqlCeParameter : DbParameter
{
    public SqlCeParameter() { }

    public SqlCeParameter(string parameterName, object? value)
    {
        ParameterName = parameterName;
        Value = value;
    }

    public SqlCeParameter(string parameterName, SqlDbType dbType, int size)
    {
        ParameterName = parameterName;
        SqlDbType = dbType;
        Size = size;
    }

    public SqlDbType SqlDbType { get; set; }

    public override DbType DbType { get; set; } = DbType.String;

    public override ParameterDirection Direction { get; set; } = ParameterDirection.Input;

    public override bool IsNullable { get; set; }

    [AllowNull]
    public override string ParameterName { get; set; } = string.Empty;

    [AllowNull]
    public override string SourceColumn { get; set; } = string.Empty;

    public override bool SourceColumnNullMapping { get; set; }

    public override int Size { get; set; }

    public override object? Value { get; set; }

    public override void ResetDbType() => DbType = DbType.String;
}

public sealed class SqlCeParameterCollection : DbParameterCollection
{
    private readonly List<SqlCeParameter> items = new();

    public override int Count => items.Count;

    public override object SyncRoot => ((ICollection)items).SyncRoot;

    public override int Add(object value)
    {
        items.Add((SqlCeParameter)value);
        return items.Count - 1;
    }

    public override void AddRange(Array values)
    {
        foreach (var value in values) Add(value);
    }

    public override void Clear() => items.Clear();

    public override bool Contains(object value) => value is SqlCeParameter p && items.Contains(p);

    public override bool Contains(string value) => IndexOf(value) >= 0;

    public override void CopyTo(Array array, int index) => ((ICollection)items).CopyTo(array, index);

    public override IEnumerator GetEnumerator() => items.GetEnumerator();

    public override int IndexOf(object value) => value is SqlCeParameter p ? items.IndexOf(p) : -1;

    public override int IndexOf(string parameterName) =>
        items.FindIndex(p => string.Equals(p.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase));

    public override void Insert(int index, object value) => items.Insert(index, (SqlCeParameter)value);

    public override void Remove(object value) => items.Remove((SqlCeParameter)value);

    public override void RemoveAt(int index) => items.RemoveAt(index);

    public override void RemoveAt(string parameterName) => items.RemoveAt(IndexOfExisting(parameterName));

    protected override DbParameter GetParameter(int index) => items[index];

    protected override DbParameter GetParameter(string parameterName) => items[IndexOfExisting(parameterName)];

    protected override void SetParameter(int index, DbParameter value) => items[index] = (SqlCeParameter)value;

    protected override void SetParameter(string parameterName, DbParameter value) =>
        items[IndexOfExisting(parameterName)] = (SqlCeParameter)value;

    private int IndexOfExisting(string parameterName)
    {
        int i = IndexOf(parameterName);
        return i >= 0 ? i : throw new IndexOutOfRangeException($"No parameter named '{parameterName}'.");
    }
}

public class SqlCeDataAdapter : DbDataAdapter
{
    public SqlCeDataAdapter(string selectCommandText, SqlCeConnection? connection) =>
        SelectCommand = new SqlCeCommand(selectCommandText, connection);
}

/// <summary>
/// Builds the INSERT, UPDATE and DELETE commands of an adapter from its SELECT; parameters are
/// marked as the adapter code in 006_MetaAdapter writes them for this engine.
/// </summary>
public class SqlCeCommandBuilder : DbCommandBuilder
{
    public SqlCeCommandBuilder(SqlCeDataAdapter adapter) => DataAdapter = adapter;

    protected override void ApplyParameterInfo(DbParameter parameter, DataRow row, StatementType statementType, bool whereClause) { }

    protected override string GetParameterName(int parameterOrdinal) => "@p" + parameterOrdinal;

    protected override string GetParameterName(string parameterName) => "@" + parameterName;

    protected override string GetParameterPlaceholder(int parameterOrdinal) => "@p" + parameterOrdinal;

    /// <summary>Nothing to hook: updates never run, as there is no open connection.</summary>
    protected override void SetRowUpdatingHandler(DbDataAdapter adapter) { }
}

/// <summary>Creates database files; with no SQL Server Compact engine here, it throws.</summary>
public class SqlCeEngine(string connectionString)
{
    public string ConnectionString { get; } = connectionString;

    public void CreateDatabase() => throw new InvalidOperationException(SqlCeConnection.NoServer);
}
