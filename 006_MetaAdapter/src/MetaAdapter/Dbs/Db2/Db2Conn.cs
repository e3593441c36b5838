/*
 * Manages a Db2 connection from stored connection settings: it builds the driver's connection
 * string, switches databases by rebuilding that string, and runs SQL that returns data readers
 * using the shared command timeout.
 */
using IBM.Data.Db2;
using System.Data;


namespace MetaAdapter.Dbs.Db2;

public class Db2Conn : Meta.Conn
{
	public Db2Conn(Meta.ConnInfo info)
	{
		ConnectionInfo = info;
		NativeConnection = new DB2Connection();
	}

	public DB2Connection NativeConnection
	{
		get => (DB2Connection) DbConnection;
		set => DbConnection = value;
	}

	protected override sealed string BuildConnectionString()
	{
		var cs = new DB2ConnectionStringBuilder
		{
			Server = FormatHostPort(ConnectionInfo.Server, ConnectionInfo.Port),
			Database = ConnectionInfo.Database,
			UserID = ConnectionInfo.Username,
			Password = ConnectionInfo.Password,
			Connect_Timeout = 30
		};
		if (ConnectionInfo.Encrypted)
		{
			cs.Security = "SSL";
			cs.SSLServerCertificate = ConnectionInfo.SslCertificate;
		}

		if (ConnectionInfo.UseSsh)
			cs.Server = FormatHostPort("127.0.0.1", ConnectionInfo.SshLocalForwardingPort);
		return cs.ConnectionString;
	}

	public override void UseDatabase(string dbName)
	{
		// The info is a record, so with makes a changed copy, and the connection string is then
		// rebuilt from that copy.
		ConnectionInfo = ConnectionInfo with { Database = dbName };
		DbConnection.ConnectionString = BuildConnectionString();
	}

	public override IDataReader DataReader(string sql)
	{
		var command = new DB2Command(sql, NativeConnection) {CommandTimeout = CommandTimeoutSeconds};
		return command.ExecuteReader();
	}

	public IDataReader DataReader(string sql, CommandBehavior behavior)
	{
		var command = new DB2Command(sql, NativeConnection) {CommandTimeout = CommandTimeoutSeconds};
		return command.ExecuteReader(behavior);
	}

	/// <summary>
	/// Joins the host and port with a colon, so host db1 and port 50000 give db1:50000.
	/// </summary>
	internal static string FormatHostPort(string ln, int port) => $"{ln}:{port}";
}
