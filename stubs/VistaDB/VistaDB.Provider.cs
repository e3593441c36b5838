// Stand-in for VistaDB (ADO.NET provider and direct data access of the VistaDB embedded database),
// which no registry serves. It holds only the classes and members that 006_MetaAdapter calls
// (Dbs/VistaDb: VistaDbConn.cs, VistaDbDatabase.cs), written from those calls. No VistaDB database
// engine can be had on this machine, so a connection opens nothing: Open (and OpenAsync) throws,
// saying so, and whatever needs an open connection (commands, transactions, schema queries) throws
// too. Packing a database file, which needs the engine, throws as well.
using System.Collections;
using System.Data;
using System.Data.Common;
using System.Diagnostics.CodeAnalysis;

namespace VistaDB.Provider;

/// <summary>A connection that opens nothing: there is no VistaDB database engine here.</summary>
public class VistaDBConnection : DbConnection
{
    internal const string NoServer =
        "No VistaDB database engine is here: VistaDB is a stand-in on this machine, so a connection opens nothing.";

    private string connectionString;

    public VistaDBConnection() => connectionString = string.Empty;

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

    public override DataTable GetSchema(string collectionName) => throw NotOpen();

    public override DataTable GetSchema(string collectionName, string?[] restrictionValues) => throw NotOpen();

    protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel) => throw NotOpen();

    protected override DbCommand CreateDbCommand() => new VistaDBCommand(string.Empty, this);

    /// <summary>What every call that needs an open connection throws.</summary>
    internal static InvalidOperationException NotOpen() => new("The connection is not open. " + NoServer);
}

/// <summary>A command; running it needs an open connection, so every Execute throws.</summary>
public class VistaDBCommand : DbCommand
{
    public VistaDBCommand(string commandText, VistaDBConnection? connection)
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

    protected override DbParameterCollection DbParameterCollection { get; } = new VistaDBParameterCollection();

    public override void Cancel() { }

    public override void Prepare() => throw VistaDBConnection.NotOpen();

    public override int ExecuteNonQuery() => throw VistaDBConnection.NotOpen();

    public override object? ExecuteScalar() => throw VistaDBConnection.NotOpen();

    protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior) => throw VistaDBConnection.NotOpen();

    protected override DbParameter CreateDbParameter() => new VistaDBParameter();
}

public class VistaDBParameter : DbParameter
{
    public VistaDBParameter() { }

    public VistaDBParameter(string parameterName, object? value)
    {
        ParameterName = parameterName;
        Value = value;
    }

    public VistaDBParameter(string parameterName, VistaDBType dbType, int size)
    {
        ParameterName = parameterName;
        VistaDBType = dbType;
        Size = size;
    }

    public VistaDBType VistaDBType { get; set; }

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

public sealed class VistaDBParameterCollection : DbParameterCollection
{
    private readonly List<VistaDBParameter> items = new();

    public override int Count => items.Count;

    public override object SyncRoot => ((ICollection)items).SyncRoot;

    public override int Add(object value)
    {
        items.Add((VistaDBParameter)value);
        return items.Count - 1;
    }

    public override void AddRange(Array values)
    {
        foreach (var value in values) Add(value);
    }

    public override void Clear() => items.Clear();

    public override bool Contains(object value) => value is VistaDBParameter p && items.Contains(p);

    public override bool Contains(string value) => IndexOf(value) >= 0;

    public override void CopyTo(Array array, int index) => ((ICollection)items).CopyTo(array, index);

    public override IEnumerator GetEnumerator() => items.GetEnumerator();

    public override int IndexOf(object value) => value is VistaDBParameter p ? items.IndexOf(p) : -1;

    public override int IndexOf(string parameterName) =>
        items.FindIndex(p => string.Equals(p.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase));

    public override void Insert(int index, object value) => items.Insert(index, (VistaDBParameter)value);

    public override void Remove(object value) => items.Remove((VistaDBParameter)value);

    public override void RemoveAt(int index) => items.RemoveAt(index);

    public override void RemoveAt(string parameterName) => items.RemoveAt(IndexOfExisting(parameterName));

    protected override DbParameter GetParameter(int index) => items[index];

    protected override DbParameter GetParameter(string parameterName) => items[IndexOfExisting(parameterName)];

    protected override void SetParameter(int index, DbParameter value) => items[index] = (VistaDBParameter)value;

    protected override void SetParameter(string parameterName, DbParameter value) =>
        items[IndexOfExisting(parameterName)] = (VistaDBParameter)value;

    private int IndexOfExisting(string parameterName)
    {
        int i = IndexOf(parameterName);
        return i >= 0 ? i : throw new IndexOutOfRangeException($"No parameter named '{parameterName}'.");
    }
}

public class VistaDBDataAdapter : DbDataAdapter
{
    public VistaDBDataAdapter(string selectCommandText, VistaDBConnection? connection) =>
        SelectCommand = new VistaDBCommand(selectCommandText, connection);
}
