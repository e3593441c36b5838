/*
 * Holds the shared state of one database connection: an ADO.NET connection, a ConnInfo describing
 * the target, two timeouts and a message log. Subclasses supply the reader and the connection
 * string, and switching database rebuilds that string from the updated ConnInfo.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Text;
using Util.Extensions;

namespace Meta;

public abstract class Conn
{
    protected readonly List<string> messages = new ();

    public DbConnection? DbConnection;

    private readonly Guid _id = Guid.NewGuid();

    /// <summary>
    /// Defaults to 30 seconds; the command timeout starts at 0, and neither value is passed to
    /// DbConnection here.
    /// </summary>
    private int _connectionTimeoutSeconds = 30;

    private int _commandTimeoutSeconds;

    protected Conn()
    {
    }

    public ConnInfo ConnectionInfo
    {
        get;
        set;
    } = null!;

    public Guid Id => this._id;

    public int ConnectionTimeoutSeconds
    {
        get => this._connectionTimeoutSeconds;
        set => this._connectionTimeoutSeconds = value;
    }

    public int CommandTimeoutSeconds
    {
        get => this._commandTimeoutSeconds;
        set => this._commandTimeoutSeconds = value;
    }

    /// <summary>
    /// Reads and writes straight through to DbConnection, which must be set first or this throws
    /// NullReferenceException.
    /// </summary>
    public string NativeConnectionString
    {
        get => this.DbConnection!.ConnectionString;
        set => this.DbConnection!.ConnectionString = value;
    }

    public virtual void UseDatabase(string dbName)
    {
        // The record copy replaces only Database, so BuildConnectionString sees the new name with
        // every other setting kept.
        this.ConnectionInfo = this.ConnectionInfo with { Database = dbName };
        this.DbConnection!.ConnectionString = this.BuildConnectionString();
    }

    public string DatabaseName => this.ConnectionInfo.Database;
    
    public string Charset => this.ConnectionInfo.Charset;
    
    public int Dialect => this.ConnectionInfo.FirebirdDialect;
    
    public string ServerVersion => this.DbConnection!.ServerVersion;

    /// <summary>
    /// Joined with CRLF; an empty log gives an empty string.
    /// </summary>
    public string Messages => string.Join("\r\n", this.messages.ToArray());

    public void ClearMessages()
    {
        this.messages.Clear();
    }

    public void AddMessage(string msg)
    {
        this.messages.Add(msg);
    }

    public abstract IDataReader DataReader(string sql);

    protected abstract string BuildConnectionString();
    
    /// <summary>
    /// Builds one key=value; fragment, e.g. ConnElement("User", "sa") gives "User=sa;", or null
    /// when the value has no content.
    /// </summary>
    [return: NotNullIfNotNull(nameof(value))]
    protected string? ConnElement(string key, string? value) => !value.HasContent() ? null : key + "=" + value + ";";

    /// <summary>
    /// Writes one value of a key=value pair by the connection-string quoting rules, so that a parser
    /// reads back the same value, e.g. QuoteValue("pa;ss") gives "\"pa;ss\"" and QuoteValue("sa") "sa";
    /// null stays null.
    /// </summary>
    [return: NotNullIfNotNull(nameof(value))]
    protected static string? QuoteValue(string? value)
    {
        if (value is null)
            return null;
        var pair = new StringBuilder();
        DbConnectionStringBuilder.AppendKeyValuePair(pair, "k", value);
        return pair.ToString(2, pair.Length - 2);
    }
}
