// Stand-in for AdoNetCore.AseClient (ADO.NET provider for SAP/Sybase ASE), which no registry serves.
// It holds only the classes and members that 006_MetaAdapter calls (Dbs/SybaseAse: SybaseAseConn.cs,
// SybaseAseDatabase.cs), written from those calls. No Sybase ASE server can be had on this machine, so
// a connection opens nothing: Open (and OpenAsync) throws, saying so, and whatever needs an open
// connection (commands, transactions) throws too.
using System.Collections;
using System.Data;
using System.Data.Common;
using System.Diagnostics.CodeAnalysis;

namespace AdoNetCore.AseClient;

/// <summary>A connection that opens nothing: there is no Sybase ASE server here.</summary>
public class AseConnection : DbConnection
{
    internal const string NoServer =
        "No Sybase ASE server is here: AdoNetCore.AseClient is a stand-in on this machine, so a connection opens nothing.";

    private string connectionString;

    public AseConnection() => connectionString = string.Empty;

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

    protected override DbCommand CreateDbCommand() => new AseCommand(string.Empty, this);

    /// <summary>What every call that needs an open connection throws.</summary>
    internal static InvalidOperationException NotOpen() => new("The connection is not open. " + NoServer);
}

/// <summary>A command; running it needs an open connection, so every Execute throws.</summary>
public class AseCommand : DbCommand
{
    public AseCommand(string commandText) => CommandText = commandText;

    public AseCommand(string commandText, AseConnection? connection)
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

    protected override DbParameterCollection DbParameterCollection { get; } = new AseParameterCollection();

    public override void Cancel() { }

    public override void Prepare() => throw AseConnection.NotOpen();

    public override int ExecuteNonQuery() => throw AseConnection.NotOpen();

    public override object? ExecuteScalar() => throw AseConnection.NotOpen();

    protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior) => throw AseConnection.NotOpen();

    protected override DbParameter CreateDbParameter() => new AseParameter();
}

public class AseParameter : DbParameter
{
    public AseParameter() { }

    public AseParameter(string parameterName, object? value)
    {
        ParameterName = parameterName;
        Value = value;
    }

    public AseParameter(string parameterName, AseDbType dbType, int size)
    {
        ParameterName = parameterName;
        AseDbType = dbType;
        Size = size;
    }

    public AseDbType AseDbType { get; set; }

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

public sealed class AseParameterCollection : DbParameterCollection
{
    private readonly List<AseParameter> items = new();

    public override int Count => items.Count;

    public override object SyncRoot => ((ICollection)items).SyncRoot;

    public override int Add(object value)
    {
        items.Add((AseParameter)value);
        return items.Count - 1;
    }

    public override void AddRange(Array values)
    {
        foreach (var value in values) Add(value);
    }

    public override void Clear() => items.Clear();

    public override bool Contains(object value) => value is AseParameter p && items.Contains(p);

    public override bool Contains(string value) => IndexOf(value) >= 0;

    public override void CopyTo(Array array, int index) => ((ICollection)items).CopyTo(array, index);

    public override IEnumerator GetEnumerator() => items.GetEnumerator();

    public override int IndexOf(object value) => value is AseParameter p ? items.IndexOf(p) : -1;

    public override int IndexOf(string parameterName) =>
        items.FindIndex(p => string.Equals(p.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase));

    public override void Insert(int index, object value) => items.Insert(index, (AseParameter)value);

    public override void Remove(object value) => items.Remove((AseParameter)value);

    public override void RemoveAt(int index) => items.RemoveAt(index);

    public override void RemoveAt(string parameterName) => items.RemoveAt(IndexOfExisting(parameterName));

    protected override DbParameter GetParameter(int index) => items[index];

    protected override DbParameter GetParameter(string parameterName) => items[IndexOfExisting(parameterName)];

    protected override void SetParameter(int index, DbParameter value) => items[index] = (AseParameter)value;

    protected override void SetParameter(string parameterName, DbParameter value) =>
        items[IndexOfExisting(parameterName)] = (AseParameter)value;

    private int IndexOfExisting(string parameterName)
    {
        int i = IndexOf(parameterName);
        return i >= 0 ? i : throw new IndexOutOfRangeException($"No parameter named '{parameterName}'.");
    }
}

public class AseDataAdapter : DbDataAdapter
{
    public AseDataAdapter(string selectCommandText, AseConnection? connection) =>
        SelectCommand = new AseCommand(selectCommandText, connection);
}

/// <summary>
/// Builds the INSERT, UPDATE and DELETE commands of an adapter from its SELECT; parameters are
/// marked as the adapter code in 006_MetaAdapter writes them for this engine.
/// </summary>
public class AseCommandBuilder : DbCommandBuilder
{
    public AseCommandBuilder(AseDataAdapter adapter) => DataAdapter = adapter;

    protected override void ApplyParameterInfo(DbParameter parameter, DataRow row, StatementType statementType, bool whereClause) { }

    protected override string GetParameterName(int parameterOrdinal) => "@p" + parameterOrdinal;

    protected override string GetParameterName(string parameterName) => "@" + parameterName;

    protected override string GetParameterPlaceholder(int parameterOrdinal) => "@p" + parameterOrdinal;

    /// <summary>Nothing to hook: updates never run, as there is no open connection.</summary>
    protected override void SetRowUpdatingHandler(DbDataAdapter adapter) { }
}

/// <summary>The ASE types a parameter is bound as (those the adapter maps to).</summary>
public enum AseDbType
{
    BigInt,
    Binary,
    Bit,
    Date,
    DateTime,
    Decimal,
    Double,
    Integer,
    Money,
    NChar,
    NVarChar,
    Real,
    SmallInt,
    Text,
    Time,
    TinyInt,
    VarChar
}
