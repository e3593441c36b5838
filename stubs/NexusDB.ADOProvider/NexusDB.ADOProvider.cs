// Stand-in for NexusDB.ADOProvider (ADO.NET provider for NexusDB), which no registry serves. It holds
// only the classes and members that 006_MetaAdapter calls (Dbs/NexusDb: NexusDbConn.cs,
// NexusDbDatabase.cs; src/NexusDbTable.cs names the namespace), written from those calls. No NexusDB
// server or embedded engine can be had on this machine, so a connection opens nothing: Open (and
// OpenAsync) throws, saying so, and whatever needs an open connection (commands, transactions) throws
// too.
using System.Collections;
using System.Data;
using System.Data.Common;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;

namespace NexusDB.ADOProvider;

/// <summary>A connection that opens nothing: there is no NexusDB server or embedded engine here.</summary>
public class NxConnection : DbConnection
{
    internal const string NoServer =
        "No NexusDB server or embedded engine is here: NexusDB.ADOProvider is a stand-in on this machine, so a connection opens nothing.";

    private string connectionString;

    public NxConnection() => connectionString = string.Empty;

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

    protected override DbCommand CreateDbCommand() => new NxCommand(string.Empty, this);

    /// <summary>What every call that needs an open connection throws.</summary>
    internal static InvalidOperationException NotOpen() => new("The connection is not open. " + NoServer);
}

/// <summary>A command; running it needs an open connection, so every Execute throws.</summary>
public class NxCommand : DbCommand
{
    public NxCommand(string commandText) => CommandText = commandText;

    public NxCommand(string commandText, NxConnection? connection)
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

    protected override DbParameterCollection DbParameterCollection { get; } = new NxParameterCollection();

    public override void Cancel() { }

    public override void Prepare() => throw NxConnection.NotOpen();

    public override int ExecuteNonQuery() => throw NxConnection.NotOpen();

    public override object? ExecuteScalar() => throw NxConnection.NotOpen();

    protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior) => throw NxConnection.NotOpen();

    protected override DbParameter CreateDbParameter() => new NxParameter();
}

public class NxParameter : DbParameter
{
    public NxParameter() { }

    public NxParameter(string parameterName, object? value)
    {
        ParameterName = parameterName;
        Value = value;
    }

    /// <summary>Name, type and value (the adapter hands its parameter size in as the value).</summary>
    public NxParameter(string parameterName, DbType dbType, object? value)
    {
        ParameterName = parameterName;
        DbType = dbType;
        Value = value;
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

public sealed class NxParameterCollection : DbParameterCollection
{
    private readonly List<NxParameter> items = new();

    public override int Count => items.Count;

    public override object SyncRoot => ((ICollection)items).SyncRoot;

    public override int Add(object value)
    {
        items.Add((NxParameter)value);
        return items.Count - 1;
    }

    public override void AddRange(Array values)
    {
        foreach (var value in values) Add(value);
    }

    public override void Clear() => items.Clear();

    public override bool Contains(object value) => value is NxParameter p && items.Contains(p);

    public override bool Contains(string value) => IndexOf(value) >= 0;

    public override void CopyTo(Array array, int index) => ((ICollection)items).CopyTo(array, index);

    public override IEnumerator GetEnumerator() => items.GetEnumerator();

    public override int IndexOf(object value) => value is NxParameter p ? items.IndexOf(p) : -1;

    public override int IndexOf(string parameterName) =>
        items.FindIndex(p => string.Equals(p.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase));

    public override void Insert(int index, object value) => items.Insert(index, (NxParameter)value);

    public override void Remove(object value) => items.Remove((NxParameter)value);

    public override void RemoveAt(int index) => items.RemoveAt(index);

    public override void RemoveAt(string parameterName) => items.RemoveAt(IndexOfExisting(parameterName));

    protected override DbParameter GetParameter(int index) => items[index];

    protected override DbParameter GetParameter(string parameterName) => items[IndexOfExisting(parameterName)];

    protected override void SetParameter(int index, DbParameter value) => items[index] = (NxParameter)value;

    protected override void SetParameter(string parameterName, DbParameter value) =>
        items[IndexOfExisting(parameterName)] = (NxParameter)value;

    private int IndexOfExisting(string parameterName)
    {
        int i = IndexOf(parameterName);
        return i >= 0 ? i : throw new IndexOutOfRangeException($"No parameter named '{parameterName}'.");
    }
}

public class NxDataAdapter : DbDataAdapter
{
    public NxDataAdapter(string selectCommandText, NxConnection? connection) =>
        SelectCommand = new NxCommand(selectCommandText, connection);
}

/// <summary>Connection-string keys as the adapter code sets them.</summary>
public class NxDbConnectionStringBuilder : DbConnectionStringBuilder
{
    public string? Database { get => Text("Database"); set => this["Database"] = value; }

    public bool Embedded { get => Flag("Embedded"); set => this["Embedded"] = value; }

    public string? Username { get => Text("Username"); set => this["Username"] = value; }

    public string? Password { get => Text("Password"); set => this["Password"] = value; }

    private string? Text(string key) => TryGetValue(key, out var v) ? Convert.ToString(v, CultureInfo.InvariantCulture) : null;

    private bool Flag(string key) => TryGetValue(key, out var v) && Convert.ToBoolean(v, CultureInfo.InvariantCulture);
}
