// Stand-in for lcpi.data.oledb (the LCPI .NET OLE DB provider that the InterBase adapter uses with
// IBProvider), which no registry serves. It holds only the classes and members that 006_MetaAdapter
// calls (Dbs/InterBase: InterbaseConn.cs, BaseIbProviderDatabase.cs), written from those calls. No
// InterBase/Firebird OLE DB provider can be had on this machine, so a connection opens nothing: Open
// (and OpenAsync) throws, saying so, and whatever needs an open connection (commands, transactions)
// throws too. Creating a database, which needs the provider and a server, throws as well.
using System.Collections;
using System.Data;
using System.Data.Common;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;

namespace lcpi.data.oledb;

/// <summary>A connection that opens nothing: there is no InterBase/Firebird OLE DB provider (IBProvider) here.</summary>
public class OleDbConnection : DbConnection
{
    internal const string NoServer =
        "No InterBase/Firebird OLE DB provider (IBProvider) is here: lcpi.data.oledb is a stand-in on this machine, so a connection opens nothing.";

    private string connectionString;

    public OleDbConnection(string connectionString) => this.connectionString = connectionString ?? string.Empty;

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

    /// <summary>Creates the database the connection string names; this needs the provider and server.</summary>
    public void CreateDatabase() => throw new InvalidOperationException(NoServer);

    protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel) => throw NotOpen();

    protected override DbCommand CreateDbCommand() => new OleDbCommand(string.Empty, this);

    /// <summary>What every call that needs an open connection throws.</summary>
    internal static InvalidOperationException NotOpen() => new("The connection is not open. " + NoServer);
}

/// <summary>A command; running it needs an open connection, so every Execute throws.</summary>
public class OleDbCommand : DbCommand
{
    public OleDbCommand() { }

    public OleDbCommand(string commandText, OleDbConnection? connection)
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

    protected override DbParameterCollection DbParameterCollection { get; } = new OleDbParameterCollection();

    public override void Cancel() { }

    public override void Prepare() => throw OleDbConnection.NotOpen();

    public override int ExecuteNonQuery() => throw OleDbConnection.NotOpen();

    public override object? ExecuteScalar() => throw OleDbConnection.NotOpen();

    protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior) => throw OleDbConnection.NotOpen();

    protected override DbParameter CreateDbParameter() => new OleDbParameter();
}

public class OleDbParameter : DbParameter
{
    public OleDbParameter() { }

    public OleDbParameter(string parameterName, object? value)
    {
        ParameterName = parameterName;
        Value = value;
    }

    public OleDbType OleDbType { get; set; }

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

public sealed class OleDbParameterCollection : DbParameterCollection
{
    private readonly List<OleDbParameter> items = new();

    public override int Count => items.Count;

    public override object SyncRoot => ((ICollection)items).SyncRoot;

    public override int Add(object value)
    {
        items.Add((OleDbParameter)value);
        return items.Count - 1;
    }

    public override void AddRange(Array values)
    {
        foreach (var value in values) Add(value);
    }

    public override void Clear() => items.Clear();

    public override bool Contains(object value) => value is OleDbParameter p && items.Contains(p);

    public override bool Contains(string value) => IndexOf(value) >= 0;

    public override void CopyTo(Array array, int index) => ((ICollection)items).CopyTo(array, index);

    public override IEnumerator GetEnumerator() => items.GetEnumerator();

    public override int IndexOf(object value) => value is OleDbParameter p ? items.IndexOf(p) : -1;

    public override int IndexOf(string parameterName) =>
        items.FindIndex(p => string.Equals(p.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase));

    public override void Insert(int index, object value) => items.Insert(index, (OleDbParameter)value);

    public override void Remove(object value) => items.Remove((OleDbParameter)value);

    public override void RemoveAt(int index) => items.RemoveAt(index);

    public override void RemoveAt(string parameterName) => items.RemoveAt(IndexOfExisting(parameterName));

    protected override DbParameter GetParameter(int index) => items[index];

    protected override DbParameter GetParameter(string parameterName) => items[IndexOfExisting(parameterName)];

    protected override void SetParameter(int index, DbParameter value) => items[index] = (OleDbParameter)value;

    protected override void SetParameter(string parameterName, DbParameter value) =>
        items[IndexOfExisting(parameterName)] = (OleDbParameter)value;

    private int IndexOfExisting(string parameterName)
    {
        int i = IndexOf(parameterName);
        return i >= 0 ? i : throw new IndexOutOfRangeException($"No parameter named '{parameterName}'.");
    }
}

public class OleDbDataAdapter : DbDataAdapter
{
    public OleDbDataAdapter(string selectCommandText, OleDbConnection? connection) =>
        SelectCommand = new OleDbCommand(selectCommandText, connection);
}

/// <summary>
/// Builds the INSERT, UPDATE and DELETE commands of an adapter from its SELECT; parameters are
/// marked as the adapter code in 006_MetaAdapter writes them for this engine.
/// </summary>
public class OleDbCommandBuilder : DbCommandBuilder
{
    public OleDbCommandBuilder(OleDbDataAdapter adapter) => DataAdapter = adapter;

    protected override void ApplyParameterInfo(DbParameter parameter, DataRow row, StatementType statementType, bool whereClause) { }

    protected override string GetParameterName(int parameterOrdinal) => "@p" + parameterOrdinal;

    protected override string GetParameterName(string parameterName) => "@" + parameterName;

    protected override string GetParameterPlaceholder(int parameterOrdinal) => "?";

    /// <summary>Nothing to hook: updates never run, as there is no open connection.</summary>
    protected override void SetRowUpdatingHandler(DbDataAdapter adapter) { }
}

/// <summary>Connection-string keys as the adapter code sets them.</summary>
public class OleDbConnectionStringBuilder : DbConnectionStringBuilder
{
    public string? Provider { get => Text("Provider"); set => this["Provider"] = value; }

    /// <summary>The OLE DB services bit mask; unset, it means every service (-1), as in OLE DB.</summary>
    public int OleDbServices
    {
        get => TryGetValue("OLE DB Services", out var v) ? Convert.ToInt32(v, CultureInfo.InvariantCulture) : -1;
        set => this["OLE DB Services"] = value;
    }

    private string? Text(string key) => TryGetValue(key, out var v) ? Convert.ToString(v, CultureInfo.InvariantCulture) : null;
}

/// <summary>The OLE DB types a parameter is bound as (those the adapter maps to).</summary>
public enum OleDbType
{
    BigInt,
    Binary,
    Boolean,
    Char,
    Currency,
    DBDate,
    DBTime,
    DBTimeStamp,
    Date,
    Decimal,
    Double,
    Guid,
    Integer,
    LongVarBinary,
    LongVarChar,
    LongVarWChar,
    SmallInt,
    TinyInt,
    UnsignedBigInt,
    UnsignedInt,
    UnsignedSmallInt,
    UnsignedTinyInt,
    VarChar
}
