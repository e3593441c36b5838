// Stand-in for Pervasive.Data.SqlClient (ADO.NET provider for Actian/Pervasive PSQL), which no
// registry serves. It holds only the classes and members that 006_MetaAdapter calls (Dbs/Pervasive:
// PervasiveConn.cs, PervasiveDatabase.cs), written from those calls. No Pervasive PSQL server can be
// had on this machine, so a connection opens nothing: Open (and OpenAsync) throws, saying so, and
// whatever needs an open connection (commands, transactions) throws too.
using System.Collections;
using System.Data;
using System.Data.Common;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;

namespace Pervasive.Data.SqlClient;

/// <summary>A connection that opens nothing: there is no Pervasive PSQL server here.</summary>
public class PsqlConnection : DbConnection
{
    internal const string NoServer =
        "No Pervasive PSQL server is here: Pervasive.Data.SqlClient is a stand-in on this machine, so a connection opens nothing.";

    private string connectionString;

    public PsqlConnection(string connectionString) => this.connectionString = connectionString ?? string.Empty;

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

    protected override DbCommand CreateDbCommand() => new PsqlCommand(string.Empty, this);

    /// <summary>What every call that needs an open connection throws.</summary>
    internal static InvalidOperationException NotOpen() => new("The connection is not open. " + NoServer);
}

/// <summary>A command; running it needs an open connection, so every Execute throws.</summary>
public class PsqlCommand : DbCommand
{
    public PsqlCommand() { }

    public PsqlCommand(string commandText, PsqlConnection? connection)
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

    protected override DbParameterCollection DbParameterCollection { get; } = new PsqlParameterCollection();

    public override void Cancel() { }

    public override void Prepare() => throw PsqlConnection.NotOpen();

    public override int ExecuteNonQuery() => throw PsqlConnection.NotOpen();

    public override object? ExecuteScalar() => throw PsqlConnection.NotOpen();

    protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior) => throw PsqlConnection.NotOpen();

    protected override DbParameter CreateDbParameter() => new PsqlParameter();
}

public class PsqlParameter : DbParameter
{
    public PsqlParameter() { }

    public PsqlParameter(string parameterName, object? value)
    {
        ParameterName = parameterName;
        Value = value;
    }

    public PsqlParameter(string parameterName, PsqlDbType dbType, int size)
    {
        ParameterName = parameterName;
        PsqlDbType = dbType;
        Size = size;
    }

    public PsqlDbType PsqlDbType { get; set; }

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

public sealed class PsqlParameterCollection : DbParameterCollection
{
    private readonly List<PsqlParameter> items = new();

    public override int Count => items.Count;

    public override object SyncRoot => ((ICollection)items).SyncRoot;

    public override int Add(object value)
    {
        items.Add((PsqlParameter)value);
        return items.Count - 1;
    }

    public override void AddRange(Array values)
    {
        foreach (var value in values) Add(value);
    }

    public override void Clear() => items.Clear();

    public override bool Contains(object value) => value is PsqlParameter p && items.Contains(p);

    public override bool Contains(string value) => IndexOf(value) >= 0;

    public override void CopyTo(Array array, int index) => ((ICollection)items).CopyTo(array, index);

    public override IEnumerator GetEnumerator() => items.GetEnumerator();

    public override int IndexOf(object value) => value is PsqlParameter p ? items.IndexOf(p) : -1;

    public override int IndexOf(string parameterName) =>
        items.FindIndex(p => string.Equals(p.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase));

    public override void Insert(int index, object value) => items.Insert(index, (PsqlParameter)value);

    public override void Remove(object value) => items.Remove((PsqlParameter)value);

    public override void RemoveAt(int index) => items.RemoveAt(index);

    public override void RemoveAt(string parameterName) => items.RemoveAt(IndexOfExisting(parameterName));

    protected override DbParameter GetParameter(int index) => items[index];

    protected override DbParameter GetParameter(string parameterName) => items[IndexOfExisting(parameterName)];

    protected override void SetParameter(int index, DbParameter value) => items[index] = (PsqlParameter)value;

    protected override void SetParameter(string parameterName, DbParameter value) =>
        items[IndexOfExisting(parameterName)] = (PsqlParameter)value;

    private int IndexOfExisting(string parameterName)
    {
        int i = IndexOf(parameterName);
        return i >= 0 ? i : throw new IndexOutOfRangeException($"No parameter named '{parameterName}'.");
    }
}

public class PsqlDataAdapter : DbDataAdapter
{
    public PsqlDataAdapter(string selectCommandText, PsqlConnection? connection) =>
        SelectCommand = new PsqlCommand(selectCommandText, connection);
}

/// <summary>
/// Builds the INSERT, UPDATE and DELETE commands of an adapter from its SELECT; parameters are
/// marked as the adapter code in 006_MetaAdapter writes them for this engine.
/// </summary>
public class PsqlCommandBuilder : DbCommandBuilder
{
    public PsqlCommandBuilder(PsqlDataAdapter adapter) => DataAdapter = adapter;

    protected override void ApplyParameterInfo(DbParameter parameter, DataRow row, StatementType statementType, bool whereClause) { }

    protected override string GetParameterName(int parameterOrdinal) => "@p" + parameterOrdinal;

    protected override string GetParameterName(string parameterName) => "@" + parameterName;

    protected override string GetParameterPlaceholder(int parameterOrdinal) => "?";

    /// <summary>Nothing to hook: updates never run, as there is no open connection.</summary>
    protected override void SetRowUpdatingHandler(DbDataAdapter adapter) { }
}

/// <summary>
/// Only the type, for the adapter's casts: a transaction needs an open connection, which the
/// stand-in never has, so none is ever made.
/// </summary>
public sealed class PsqlTransaction : DbTransaction
{
    private PsqlTransaction() { }

    protected override DbConnection? DbConnection => null;

    public override IsolationLevel IsolationLevel => IsolationLevel.Unspecified;

    public override void Commit() => throw PsqlConnection.NotOpen();

    public override void Rollback() => throw PsqlConnection.NotOpen();
}

/// <summary>Connection-string keys as the adapter code sets them.</summary>
public class PsqlConnectionStringBuilder : DbConnectionStringBuilder
{
    public string? Host { get => Text("Host"); set => this["Host"] = value; }

    public int Port { get => Number("Port"); set => this["Port"] = value; }

    public string? UserID { get => Text("User ID"); set => this["User ID"] = value; }

    public string? Password { get => Text("Password"); set => this["Password"] = value; }

    public string? ServerDSN { get => Text("ServerDSN"); set => this["ServerDSN"] = value; }

    public int ConnectionTimeout { get => Number("Connection Timeout"); set => this["Connection Timeout"] = value; }

    public string? Encoding { get => Text("Encoding"); set => this["Encoding"] = value; }

    private string? Text(string key) => TryGetValue(key, out var v) ? Convert.ToString(v, CultureInfo.InvariantCulture) : null;

    private int Number(string key) => TryGetValue(key, out var v) ? Convert.ToInt32(v, CultureInfo.InvariantCulture) : 0;
}

/// <summary>The PSQL types a parameter is bound as (those the adapter maps to).</summary>
public enum PsqlDbType
{
    BigInt,
    Binary,
    Bit,
    Char,
    Date,
    DateTime,
    Decimal,
    Double,
    Float,
    Integer,
    LongVarBinary,
    LongVarChar,
    Money,
    SmallInt,
    Time,
    Timestamp,
    TinyInt,
    UBigInt,
    UInteger,
    USmallInt,
    UTinyInt,
    UniqueIdentifier,
    VarChar
}
