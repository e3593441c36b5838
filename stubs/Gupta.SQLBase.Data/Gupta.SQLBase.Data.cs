// Stand-in for Gupta.SQLBase.Data (ADO.NET provider for SQLBase), which no registry serves. It holds
// only the classes and members that 006_MetaAdapter calls (Dbs/GuptaSqlBase: GuptaSqlBaseConn.cs,
// GuptaSqlBaseServer.cs, GuptaSqlBaseDatabase.cs), written from those calls. No SQLBase server can be
// had on this machine, so a connection opens nothing: Open (and OpenAsync) throws, saying so, and
// whatever needs an open connection (commands, transactions) throws too.
using System.Collections;
using System.Data;
using System.Data.Common;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;

namespace Gupta.SQLBase.Data;

/// <summary>A connection that opens nothing: there is no SQLBase server here.</summary>
public class SQLBaseConnection : DbConnection
{
    internal const string NoServer =
        "No SQLBase server is here: Gupta.SQLBase.Data is a stand-in on this machine, so a connection opens nothing.";

    private string connectionString;

    public SQLBaseConnection(string connectionString) => this.connectionString = connectionString ?? string.Empty;

    /// <summary>Kept as given; it is read only when the connection opens, which it never does.</summary>
    [AllowNull]
    public override string ConnectionString
    {
        get => connectionString;
        set => connectionString = value ?? string.Empty;
    }

    /// <summary>
    /// Fixed empty here, whatever the connection string names. The DbConnection contract has
    /// Database give the current database, or the one to be used once the connection opens.
    /// </summary>
    public override string Database => string.Empty;

    /// <summary>
    /// Fixed empty here too. Under the DbConnection contract, DataSource names the server to
    /// connect to, which a real provider reads from its connection string.
    /// </summary>
    public override string DataSource => string.Empty;

    public override string ServerVersion => throw NotOpen();

    public override ConnectionState State => ConnectionState.Closed;

    /// <summary>Always throws, saying why (NoServer); OpenAsync returns the same failure.</summary>
    public override void Open() => throw new InvalidOperationException(NoServer);

    public override void Close() { }

    /// <summary>
    /// Throws even though this connection was never opened. The DbConnection contract has
    /// ChangeDatabase switch the database of an open connection.
    /// </summary>
    public override void ChangeDatabase(string databaseName) => throw NotOpen();

    protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel) => throw NotOpen();

    protected override DbCommand CreateDbCommand() => new SQLBaseCommand(string.Empty, this);

    /// <summary>What every call that needs an open connection throws.</summary>
    internal static InvalidOperationException NotOpen() => new("The connection is not open. " + NoServer);
}

/// <summary>A command; running it needs an open connection, so every Execute throws.</summary>
public class SQLBaseCommand : DbCommand
{
    public SQLBaseCommand(string commandText, SQLBaseConnection? connection)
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

    protected override DbParameterCollection DbParameterCollection { get; } = new SQLBaseParameterCollection();

    public override void Cancel() { }

    public override void Prepare() => throw SQLBaseConnection.NotOpen();

    public override int ExecuteNonQuery() => throw SQLBaseConnection.NotOpen();

    public override object? ExecuteScalar() => throw SQLBaseConnection.NotOpen();

    protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior) => throw SQLBaseConnection.NotOpen();

    protected override DbParameter CreateDbParameter() => new SQLBaseParameter();
}

public class SQLBaseParameter : DbParameter
{
    public SQLBaseParameter() { }

    public SQLBaseParameter(string parameterName, object? value)
    {
        ParameterName = parameterName;
        Value = value;
    }

    public SQLBaseParameter(string parameterName, DbType dbType, int size)
    {
        ParameterName = parameterName;
        DbType = dbType;
        Size = size;
    }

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

public sealed class SQLBaseParameterCollection : DbParameterCollection
{
    private readonly List<SQLBaseParameter> items = new();

    public override int Count => items.Count;

    public override object SyncRoot => ((ICollection)items).SyncRoot;

    public override int Add(object value)
    {
        items.Add((SQLBaseParameter)value);
        return items.Count - 1;
    }

    public override void AddRange(Array values)
    {
        foreach (var value in values) Add(value);
    }

    public override void Clear() => items.Clear();

    public override bool Contains(object value) => value is SQLBaseParameter p && items.Contains(p);

    public override bool Contains(string value) => IndexOf(value) >= 0;

    public override void CopyTo(Array array, int index) => ((ICollection)items).CopyTo(array, index);

    public override IEnumerator GetEnumerator() => items.GetEnumerator();

    public override int IndexOf(object value) => value is SQLBaseParameter p ? items.IndexOf(p) : -1;

    public override int IndexOf(string parameterName) =>
        items.FindIndex(p => string.Equals(p.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase));

    public override void Insert(int index, object value) => items.Insert(index, (SQLBaseParameter)value);

    public override void Remove(object value) => items.Remove((SQLBaseParameter)value);

    public override void RemoveAt(int index) => items.RemoveAt(index);

    public override void RemoveAt(string parameterName) => items.RemoveAt(IndexOfExisting(parameterName));

    protected override DbParameter GetParameter(int index) => items[index];

    protected override DbParameter GetParameter(string parameterName) => items[IndexOfExisting(parameterName)];

    protected override void SetParameter(int index, DbParameter value) => items[index] = (SQLBaseParameter)value;

    protected override void SetParameter(string parameterName, DbParameter value) =>
        items[IndexOfExisting(parameterName)] = (SQLBaseParameter)value;

    private int IndexOfExisting(string parameterName)
    {
        int i = IndexOf(parameterName);
        return i >= 0 ? i : throw new IndexOutOfRangeException($"No parameter named '{parameterName}'.");
    }
}

public class SQLBaseDataAdapter : DbDataAdapter
{
    public SQLBaseDataAdapter(string selectCommandText, SQLBaseConnection? connection) =>
        SelectCommand = new SQLBaseCommand(selectCommandText, connection);
}

/// <summary>
/// Builds the INSERT, UPDATE and DELETE commands of an adapter from its SELECT; parameters are
/// marked as the adapter code in 006_MetaAdapter writes them for this engine.
/// </summary>
public class SQLBaseCommandBuilder : DbCommandBuilder
{
    public SQLBaseCommandBuilder(SQLBaseDataAdapter adapter) => DataAdapter = adapter;

    protected override void ApplyParameterInfo(DbParameter parameter, DataRow row, StatementType statementType, bool whereClause) { }

    protected override string GetParameterName(int parameterOrdinal) => "@p" + parameterOrdinal;

    protected override string GetParameterName(string parameterName) => "@" + parameterName;

    protected override string GetParameterPlaceholder(int parameterOrdinal) => "@p" + parameterOrdinal;

    /// <summary>Nothing to hook: updates never run, as there is no open connection.</summary>
    protected override void SetRowUpdatingHandler(DbDataAdapter adapter) { }
}

/// <summary>Connection-string keys as the adapter code sets them.</summary>
public class SQLBaseConnectionStringBuilder : DbConnectionStringBuilder
{
    public string? User { get => Text("User"); set => this["User"] = value; }

    public string? Password { get => Text("Password"); set => this["Password"] = value; }

    public string? InitialCatalog { get => Text("Initial Catalog"); set => this["Initial Catalog"] = value; }

    public string? IsolationLevel { get => Text("Isolation Level"); set => this["Isolation Level"] = value; }

    public string? DataSource { get => Text("Data Source"); set => this["Data Source"] = value; }

    public string? ServerName { get => Text("Server Name"); set => this["Server Name"] = value; }

    public ushort Port { get => (ushort)Number("Port"); set => this["Port"] = value; }

    public Transports Transport
    {
        get => TryGetValue("Transport", out var v) ? Enum.Parse<Transports>(Convert.ToString(v, CultureInfo.InvariantCulture)!, true) : Transports.TCP;
        set => this["Transport"] = value.ToString();
    }

    public bool AutoCommit { get => Flag("AutoCommit"); set => this["AutoCommit"] = value; }

    private string? Text(string key) => TryGetValue(key, out var v) ? Convert.ToString(v, CultureInfo.InvariantCulture) : null;

    private int Number(string key) => TryGetValue(key, out var v) ? Convert.ToInt32(v, CultureInfo.InvariantCulture) : 0;

    private bool Flag(string key) => TryGetValue(key, out var v) && Convert.ToBoolean(v, CultureInfo.InvariantCulture);
}

/// <summary>How a connection reaches the server.</summary>
public enum Transports
{
    TCP
}
