// Stand-in for Vertica.Data (ADO.NET provider for Vertica, namespace Vertica.Data.VerticaClient),
// which no registry serves. It holds only the classes and members that 006_MetaAdapter calls
// (Dbs/Vertica: VerticaConn.cs, VerticaServer.cs, VerticaDatabase.cs, VerticaBulkCopy.cs), written
// from those calls. No Vertica server can be had on this machine, so a connection opens nothing: Open
// (and OpenAsync) throws, saying so, and whatever needs an open connection (commands, transactions,
// COPY streams) throws too.
using System.Collections;
using System.Data;
using System.Data.Common;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;

namespace Vertica.Data.VerticaClient;

/// <summary>A connection that opens nothing: there is no Vertica server here.</summary>
public class VerticaConnection : DbConnection
{
    internal const string NoServer =
        "No Vertica server is here: Vertica.Data is a stand-in on this machine, so a connection opens nothing.";

    private string connectionString;

    public VerticaConnection() => connectionString = string.Empty;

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

    protected override DbCommand CreateDbCommand() => new VerticaCommand(string.Empty, this);

    /// <summary>What every call that needs an open connection throws.</summary>
    internal static InvalidOperationException NotOpen() => new("The connection is not open. " + NoServer);
}

/// <summary>A command; running it needs an open connection, so every Execute throws.</summary>
public class VerticaCommand : DbCommand
{
    public VerticaCommand(string commandText) => CommandText = commandText;

    public VerticaCommand(string commandText, VerticaConnection? connection)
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

    protected override DbParameterCollection DbParameterCollection { get; } = new VerticaParameterCollection();

    public override void Cancel() { }

    public override void Prepare() => throw VerticaConnection.NotOpen();

    public override int ExecuteNonQuery() => throw VerticaConnection.NotOpen();

    public override object? ExecuteScalar() => throw VerticaConnection.NotOpen();

    protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior) => throw VerticaConnection.NotOpen();

    protected override DbParameter CreateDbParameter() => new VerticaParameter();
}

public class VerticaParameter : DbParameter
{
    public VerticaParameter() { }

    public VerticaParameter(string parameterName, object? value)
    {
        ParameterName = parameterName;
        Value = value;
    }

    public VerticaParameter(string parameterName, VerticaType dbType, int size)
    {
        ParameterName = parameterName;
        VerticaType = dbType;
        Size = size;
    }

    public VerticaType VerticaType { get; set; }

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

public sealed class VerticaParameterCollection : DbParameterCollection
{
    private readonly List<VerticaParameter> items = new();

    public override int Count => items.Count;

    public override object SyncRoot => ((ICollection)items).SyncRoot;

    public override int Add(object value)
    {
        items.Add((VerticaParameter)value);
        return items.Count - 1;
    }

    public override void AddRange(Array values)
    {
        foreach (var value in values) Add(value);
    }

    public override void Clear() => items.Clear();

    public override bool Contains(object value) => value is VerticaParameter p && items.Contains(p);

    public override bool Contains(string value) => IndexOf(value) >= 0;

    public override void CopyTo(Array array, int index) => ((ICollection)items).CopyTo(array, index);

    public override IEnumerator GetEnumerator() => items.GetEnumerator();

    public override int IndexOf(object value) => value is VerticaParameter p ? items.IndexOf(p) : -1;

    public override int IndexOf(string parameterName) =>
        items.FindIndex(p => string.Equals(p.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase));

    public override void Insert(int index, object value) => items.Insert(index, (VerticaParameter)value);

    public override void Remove(object value) => items.Remove((VerticaParameter)value);

    public override void RemoveAt(int index) => items.RemoveAt(index);

    public override void RemoveAt(string parameterName) => items.RemoveAt(IndexOfExisting(parameterName));

    protected override DbParameter GetParameter(int index) => items[index];

    protected override DbParameter GetParameter(string parameterName) => items[IndexOfExisting(parameterName)];

    protected override void SetParameter(int index, DbParameter value) => items[index] = (VerticaParameter)value;

    protected override void SetParameter(string parameterName, DbParameter value) =>
        items[IndexOfExisting(parameterName)] = (VerticaParameter)value;

    private int IndexOfExisting(string parameterName)
    {
        int i = IndexOf(parameterName);
        return i >= 0 ? i : throw new IndexOutOfRangeException($"No parameter named '{parameterName}'.");
    }
}

public class VerticaDataAdapter : DbDataAdapter
{
    public VerticaDataAdapter(VerticaCommand selectCommand) => SelectCommand = selectCommand;
}

/// <summary>Connection-string keys as the adapter code sets them.</summary>
public class VerticaConnectionStringBuilder : DbConnectionStringBuilder
{
    public string? Host { get => Text("Host"); set => this["Host"] = value; }

    public int Port { get => Number("Port"); set => this["Port"] = value; }

    public string? Database { get => Text("Database"); set => this["Database"] = value; }

    public string? User { get => Text("User"); set => this["User"] = value; }

    public string? Password { get => Text("Password"); set => this["Password"] = value; }

    public bool SSL { get => Flag("SSL"); set => this["SSL"] = value; }

    private string? Text(string key) => TryGetValue(key, out var v) ? Convert.ToString(v, CultureInfo.InvariantCulture) : null;

    private int Number(string key) => TryGetValue(key, out var v) ? Convert.ToInt32(v, CultureInfo.InvariantCulture) : 0;

    private bool Flag(string key) => TryGetValue(key, out var v) && Convert.ToBoolean(v, CultureInfo.InvariantCulture);
}

/// <summary>
/// A COPY ... FROM STDIN statement fed from streams. It runs on the server, so it needs an open
/// connection from Start on.
/// </summary>
public class VerticaCopyStream(VerticaConnection connection, string copySql)
{
    private readonly List<Stream> streams = new();

    public VerticaConnection Connection { get; } = connection;

    public string CopySql { get; } = copySql;

    /// <summary>Row numbers the server rejected.</summary>
    public IList<long> Rejects { get; } = new List<long>();

    public void Start() => throw VerticaConnection.NotOpen();

    public void AddStream(Stream stream, bool compressed) => streams.Add(stream);

    public void Execute() => throw VerticaConnection.NotOpen();

    public void Finish() => throw VerticaConnection.NotOpen();
}

/// <summary>The Vertica types a parameter is bound as (those the adapter maps to).</summary>
public enum VerticaType
{
    BigInt,
    Binary,
    Boolean,
    Date,
    DateTime,
    Double,
    LongVarBinary,
    LongVarChar,
    Time,
    VarBinary,
    VarChar
}
