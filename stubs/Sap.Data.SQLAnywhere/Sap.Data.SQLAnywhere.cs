// Stand-in for Sap.Data.SQLAnywhere (ADO.NET provider for SQL Anywhere), which no registry serves. It
// holds only the classes and members that 006_MetaAdapter calls (Dbs/SybaseAsa: SybaseAsaConn.cs,
// SybaseAsaDatabase.cs; SybaseIq reuses them; src/NexusDbTable.cs names the namespace), written from
// those calls. No SQL Anywhere server can be had on this machine, so a connection opens nothing: Open
// (and OpenAsync) throws, saying so, and whatever needs an open connection (commands, transactions)
// throws too.
using System.Collections;
using System.Data;
using System.Data.Common;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;

namespace Sap.Data.SQLAnywhere;

/// <summary>A connection that opens nothing: there is no SQL Anywhere server here.</summary>
public class SAConnection : DbConnection
{
    internal const string NoServer =
        "No SQL Anywhere server is here: Sap.Data.SQLAnywhere is a stand-in on this machine, so a connection opens nothing.";

    private string connectionString;

    public SAConnection() => connectionString = string.Empty;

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

    protected override DbCommand CreateDbCommand() => new SACommand(string.Empty, this);

    /// <summary>What every call that needs an open connection throws.</summary>
    internal static InvalidOperationException NotOpen() => new("The connection is not open. " + NoServer);
}

/// <summary>A command; running it needs an open connection, so every Execute throws.</summary>
public class SACommand : DbCommand
{
    public SACommand(string commandText, SAConnection? connection)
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

    protected override DbParameterCollection DbParameterCollection { get; } = new SAParameterCollection();

    public override void Cancel() { }

    public override void Prepare() => throw SAConnection.NotOpen();

    public override int ExecuteNonQuery() => throw SAConnection.NotOpen();

    public override object? ExecuteScalar() => throw SAConnection.NotOpen();

    protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior) => throw SAConnection.NotOpen();

    protected override DbParameter CreateDbParameter() => new SAParameter();
}

public class SAParameter : DbParameter
{
    public SAParameter() { }

    public SAParameter(string parameterName, object? value)
    {
        ParameterName = parameterName;
        Value = value;
    }

    public SAParameter(string parameterName, SADbType dbType, int size)
    {
        ParameterName = parameterName;
        SADbType = dbType;
        Size = size;
    }

    public SADbType SADbType { get; set; }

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

public sealed class SAParameterCollection : DbParameterCollection
{
    private readonly List<SAParameter> items = new();

    public override int Count => items.Count;

    public override object SyncRoot => ((ICollection)items).SyncRoot;

    public override int Add(object value)
    {
        items.Add((SAParameter)value);
        return items.Count - 1;
    }

    public override void AddRange(Array values)
    {
        foreach (var value in values) Add(value);
    }

    public override void Clear() => items.Clear();

    public override bool Contains(object value) => value is SAParameter p && items.Contains(p);

    public override bool Contains(string value) => IndexOf(value) >= 0;

    public override void CopyTo(Array array, int index) => ((ICollection)items).CopyTo(array, index);

    public override IEnumerator GetEnumerator() => items.GetEnumerator();

    public override int IndexOf(object value) => value is SAParameter p ? items.IndexOf(p) : -1;

    public override int IndexOf(string parameterName) =>
        items.FindIndex(p => string.Equals(p.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase));

    public override void Insert(int index, object value) => items.Insert(index, (SAParameter)value);

    public override void Remove(object value) => items.Remove((SAParameter)value);

    public override void RemoveAt(int index) => items.RemoveAt(index);

    public override void RemoveAt(string parameterName) => items.RemoveAt(IndexOfExisting(parameterName));

    protected override DbParameter GetParameter(int index) => items[index];

    protected override DbParameter GetParameter(string parameterName) => items[IndexOfExisting(parameterName)];

    protected override void SetParameter(int index, DbParameter value) => items[index] = (SAParameter)value;

    protected override void SetParameter(string parameterName, DbParameter value) =>
        items[IndexOfExisting(parameterName)] = (SAParameter)value;

    private int IndexOfExisting(string parameterName)
    {
        int i = IndexOf(parameterName);
        return i >= 0 ? i : throw new IndexOutOfRangeException($"No parameter named '{parameterName}'.");
    }
}

public class SADataAdapter : DbDataAdapter
{
    public SADataAdapter(string selectCommandText, SAConnection? connection) =>
        SelectCommand = new SACommand(selectCommandText, connection);
}

/// <summary>
/// Builds the INSERT, UPDATE and DELETE commands of an adapter from its SELECT; parameters are
/// marked as the adapter code in 006_MetaAdapter writes them for this engine.
/// </summary>
public class SACommandBuilder : DbCommandBuilder
{
    public SACommandBuilder(SADataAdapter adapter) => DataAdapter = adapter;

    protected override void ApplyParameterInfo(DbParameter parameter, DataRow row, StatementType statementType, bool whereClause) { }

    protected override string GetParameterName(int parameterOrdinal) => "@p" + parameterOrdinal;

    protected override string GetParameterName(string parameterName) => "@" + parameterName;

    protected override string GetParameterPlaceholder(int parameterOrdinal) => "@p" + parameterOrdinal;

    /// <summary>Nothing to hook: updates never run, as there is no open connection.</summary>
    protected override void SetRowUpdatingHandler(DbDataAdapter adapter) { }
}

/// <summary>
/// Only the type, for the adapter's casts: a transaction needs an open connection, which the
/// stand-in never has, so none is ever made.
/// </summary>
public sealed class SATransaction : DbTransaction
{
    private SATransaction() { }

    protected override DbConnection? DbConnection => null;

    public override IsolationLevel IsolationLevel => IsolationLevel.Unspecified;

    public override void Commit() => throw SAConnection.NotOpen();

    public override void Rollback() => throw SAConnection.NotOpen();
}

/// <summary>Connection-string keys as the adapter code sets them.</summary>
public class SAConnectionStringBuilder : DbConnectionStringBuilder
{
    public string? ServerName { get => Text("ServerName"); set => this["ServerName"] = value; }

    public string? UserID { get => Text("UserID"); set => this["UserID"] = value; }

    public string? Password { get => Text("Password"); set => this["Password"] = value; }

    public string? DatabaseName { get => Text("DatabaseName"); set => this["DatabaseName"] = value; }

    public string? Host { get => Text("Host"); set => this["Host"] = value; }

    public string? Charset { get => Text("Charset"); set => this["Charset"] = value; }

    private string? Text(string key) => TryGetValue(key, out var v) ? Convert.ToString(v, CultureInfo.InvariantCulture) : null;
}

/// <summary>The SQL Anywhere types a parameter is bound as (those the adapter maps to).</summary>
public enum SADbType
{
    BigInt,
    Binary,
    Bit,
    Date,
    DateTime,
    Decimal,
    Float,
    Integer,
    Money,
    NChar,
    NText,
    NVarChar,
    SmallInt,
    Text,
    Time,
    TinyInt,
    VarChar
}
