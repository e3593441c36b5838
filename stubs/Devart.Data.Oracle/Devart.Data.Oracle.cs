// Stand-in for Devart.Data.Oracle (ADO.NET provider for Oracle), which no registry serves. It holds
// only the classes and members that 006_MetaAdapter calls (Dbs/Oracle: OracleConn.cs,
// OracleDatabase.cs, OracleManagedBulkCopy.cs), written from those calls. No Oracle server can be had
// on this machine, so a connection opens nothing: Open (and OpenAsync) throws, saying so, and whatever
// needs an open connection (commands, transactions, scripts, cursors, array binds) throws too.
using System.Collections;
using System.Data;
using System.Data.Common;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;

namespace Devart.Data.Oracle;

/// <summary>A connection that opens nothing: there is no Oracle server here.</summary>
public class OracleConnection : DbConnection
{
    internal const string NoServer =
        "No Oracle server is here: Devart.Data.Oracle is a stand-in on this machine, so a connection opens nothing.";

    private string connectionString;

    public OracleConnection(string connectionString) => this.connectionString = connectionString ?? string.Empty;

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

    protected override DbCommand CreateDbCommand() => new OracleCommand(string.Empty, this);

    /// <summary>What every call that needs an open connection throws.</summary>
    internal static InvalidOperationException NotOpen() => new("The connection is not open. " + NoServer);
}

/// <summary>A command; running it needs an open connection, so every Execute throws.</summary>
public class OracleCommand : DbCommand
{
    public OracleCommand(string commandText, OracleConnection? connection)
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

    public new OracleParameterCollection Parameters { get; } = new();

    protected override DbParameterCollection DbParameterCollection => Parameters;

    public override void Cancel() { }

    public override void Prepare() => throw OracleConnection.NotOpen();

    public override int ExecuteNonQuery() => throw OracleConnection.NotOpen();

    public override object? ExecuteScalar() => throw OracleConnection.NotOpen();

    protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior) => throw OracleConnection.NotOpen();

    /// <summary>Runs the statement once per element of the parameters' value arrays.</summary>
    public int ExecuteArray(int iters) => throw OracleConnection.NotOpen();

    protected override DbParameter CreateDbParameter() => new OracleParameter();
}

public class OracleParameter : DbParameter
{
    public OracleParameter() { }

    public OracleParameter(string parameterName, object? value)
    {
        ParameterName = parameterName;
        Value = value;
    }

    public OracleParameter(string parameterName, OracleDbType dbType)
    {
        ParameterName = parameterName;
        OracleDbType = dbType;
    }

    public OracleParameter(string parameterName, OracleDbType dbType, int size)
    {
        ParameterName = parameterName;
        OracleDbType = dbType;
        Size = size;
    }

    public OracleDbType OracleDbType { get; set; }

    public int ArrayLength { get; set; }

    public override DbType DbType { get; set; } = DbType.String;

    public override ParameterDirection Direction { get; set; } = ParameterDirection.Input;

    public override bool IsNullable { get; set; }

    [AllowNull]
    public override string ParameterName { get; set; } = string.Empty;

    [AllowNull]
    public override string SourceColumn { get; set; } = string.Empty;

    public override bool SourceColumnNullMapping { get; set; }

    public override int Size { get; set; }

    public override byte Precision { get; set; }

    public override byte Scale { get; set; }

    public override object? Value { get; set; }

    public override void ResetDbType() => DbType = DbType.String;
}

public sealed class OracleParameterCollection : DbParameterCollection
{
    private readonly List<OracleParameter> items = new();

    public override int Count => items.Count;

    public override object SyncRoot => ((ICollection)items).SyncRoot;

    public override int Add(object value)
    {
        items.Add((OracleParameter)value);
        return items.Count - 1;
    }

    public OracleParameter Add(string parameterName, OracleDbType dbType)
    {
        var parameter = new OracleParameter(parameterName, dbType);
        items.Add(parameter);
        return parameter;
    }

    public override void AddRange(Array values)
    {
        foreach (var value in values) Add(value);
    }

    public override void Clear() => items.Clear();

    public override bool Contains(object value) => value is OracleParameter p && items.Contains(p);

    public override bool Contains(string value) => IndexOf(value) >= 0;

    public override void CopyTo(Array array, int index) => ((ICollection)items).CopyTo(array, index);

    public override IEnumerator GetEnumerator() => items.GetEnumerator();

    public override int IndexOf(object value) => value is OracleParameter p ? items.IndexOf(p) : -1;

    public override int IndexOf(string parameterName) =>
        items.FindIndex(p => string.Equals(p.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase));

    public override void Insert(int index, object value) => items.Insert(index, (OracleParameter)value);

    public override void Remove(object value) => items.Remove((OracleParameter)value);

    public override void RemoveAt(int index) => items.RemoveAt(index);

    public override void RemoveAt(string parameterName) => items.RemoveAt(IndexOfExisting(parameterName));

    protected override DbParameter GetParameter(int index) => items[index];

    protected override DbParameter GetParameter(string parameterName) => items[IndexOfExisting(parameterName)];

    protected override void SetParameter(int index, DbParameter value) => items[index] = (OracleParameter)value;

    protected override void SetParameter(string parameterName, DbParameter value) =>
        items[IndexOfExisting(parameterName)] = (OracleParameter)value;

    private int IndexOfExisting(string parameterName)
    {
        int i = IndexOf(parameterName);
        return i >= 0 ? i : throw new IndexOutOfRangeException($"No parameter named '{parameterName}'.");
    }
}

public class OracleDataAdapter : DbDataAdapter
{
    public OracleDataAdapter(string selectCommandText, OracleConnection? connection) =>
        SelectCommand = new OracleCommand(selectCommandText, connection);
}

/// <summary>
/// Builds the INSERT, UPDATE and DELETE commands of an adapter from its SELECT; parameters are
/// marked as the adapter code in 006_MetaAdapter writes them for this engine.
/// </summary>
public class OracleCommandBuilder : DbCommandBuilder
{
    public OracleCommandBuilder(OracleDataAdapter adapter) => DataAdapter = adapter;

    protected override void ApplyParameterInfo(DbParameter parameter, DataRow row, StatementType statementType, bool whereClause) { }

    protected override string GetParameterName(int parameterOrdinal) => ":p" + parameterOrdinal;

    protected override string GetParameterName(string parameterName) => ":" + parameterName;

    protected override string GetParameterPlaceholder(int parameterOrdinal) => ":p" + parameterOrdinal;

    /// <summary>Nothing to hook: updates never run, as there is no open connection.</summary>
    protected override void SetRowUpdatingHandler(DbDataAdapter adapter) { }
}

/// <summary>
/// Only the type, for the adapter's casts: a transaction needs an open connection, which the
/// stand-in never has, so none is ever made.
/// </summary>
public sealed class OracleTransaction : DbTransaction
{
    private OracleTransaction() { }

    protected override DbConnection? DbConnection => null;

    public override IsolationLevel IsolationLevel => IsolationLevel.Unspecified;

    public override void Commit() => throw OracleConnection.NotOpen();

    public override void Rollback() => throw OracleConnection.NotOpen();
}

/// <summary>Connection-string keys as the adapter code sets them.</summary>
public class OracleConnectionStringBuilder : DbConnectionStringBuilder
{
    public OracleConnectionStringBuilder() { }

    public OracleConnectionStringBuilder(string connectionString) => ConnectionString = connectionString;

    public string? Server { get => Text("Server"); set => this["Server"] = value; }

    public string? UserId { get => Text("User Id"); set => this["User Id"] = value; }

    public string? Password { get => Text("Password"); set => this["Password"] = value; }

    private string? Text(string key) => TryGetValue(key, out var v) ? Convert.ToString(v, CultureInfo.InvariantCulture) : null;
}

/// <summary>Process-wide settings of the provider.</summary>
public static class DirectUtils
{
    /// <summary>Folder of the Oracle wallet that connections would read when they open.</summary>
    public static string? WalletLocation { get; set; }
}

/// <summary>Runs a script one statement at a time on a connection.</summary>
public class OracleScript(string scriptText, OracleConnection connection)
{
    public string ScriptText { get; } = scriptText;

    public OracleConnection Connection { get; } = connection;

    /// <summary>Runs the next statement and hands back its reader; this needs an open connection.</summary>
    public bool ExecuteNext(out IDataReader reader) => throw OracleConnection.NotOpen();
}

/// <summary>
/// A REF CURSOR as a server hands it back in a result; with no server, none is ever made.
/// </summary>
public sealed class OracleCursor
{
    private OracleCursor() { }

    public DbDataReader GetDataReader() => throw OracleConnection.NotOpen();
}

/// <summary>An XMLTYPE value bound to the connection it is sent on.</summary>
public sealed class OracleXml(string? value, OracleConnection connection)
{
    public string? Value { get; } = value;

    public OracleConnection Connection { get; } = connection;
}

/// <summary>An INTERVAL YEAR TO MONTH value.</summary>
public readonly struct OracleIntervalYM(int years, int months)
{
    public int Years { get; } = years;

    public int Months { get; } = months;
}

/// <summary>An INTERVAL DAY TO SECOND value.</summary>
public readonly struct OracleIntervalDS(TimeSpan value)
{
    public TimeSpan Value { get; } = value;
}

/// <summary>A string that may be NULL, as an array output parameter holds it.</summary>
public readonly struct OracleString(string? value)
{
    public bool IsNull => value is null;

    public override string ToString() => value ?? string.Empty;
}

/// <summary>The Oracle types a parameter is bound as (those the adapter maps to).</summary>
public enum OracleDbType
{
    AnyData,
    Blob,
    Char,
    Clob,
    Cursor,
    Date,
    Double,
    Float,
    Int16,
    Int64,
    Integer,
    IntervalDS,
    IntervalYM,
    Long,
    LongRaw,
    NVarChar,
    Number,
    Raw,
    TimeStamp,
    TimeStampTZ,
    VarChar,
    Xml
}
