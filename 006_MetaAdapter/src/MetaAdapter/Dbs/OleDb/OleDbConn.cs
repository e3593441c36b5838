/*
 * Base for OLE DB connections: it keeps the connection info, rebuilds the connection string when
 * the database changes, and runs reader queries on the native connection with the configured
 * timeout.
 */
using System.Data;
using System.Data.Common;
using System.Data.OleDb;
using Meta;

namespace MetaAdapter.Dbs.OleDb;

public abstract class OleDbConn : Conn {
    protected OleDbConn(ConnInfo info) {
        this.ConnectionInfo = info;
    }

    public DbConnection NativeConnection {
        get => this.DbConnection;
        set => this.DbConnection = value;
    }

    public override void UseDatabase(string dbName) {
        // The with expression copies the info with a new Database, and the rebuilt string can only
        // be assigned while the connection is closed.
        this.ConnectionInfo = this.ConnectionInfo with { Database = dbName };
        this.DbConnection.ConnectionString = this.BuildConnectionString();
    }

    /// <summary>
    /// Casts NativeConnection to OleDbConnection, so setting that property to another connection
    /// type makes both readers throw.
    /// </summary>
    public override IDataReader DataReader(string sql) =>
        new OleDbCommand(sql, (OleDbConnection)this.NativeConnection) {
            CommandTimeout = this.CommandTimeoutSeconds
        }.ExecuteReader();

    public IDataReader DataReader(string sql, CommandBehavior behavior) =>
        new OleDbCommand(sql, (OleDbConnection)this.NativeConnection) {
            CommandTimeout = this.CommandTimeoutSeconds
        }.ExecuteReader(behavior);
}
