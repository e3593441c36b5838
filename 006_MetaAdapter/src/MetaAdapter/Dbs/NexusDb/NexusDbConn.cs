/*
 * Connects to the embedded engine. The constructor stores the connection info and puts a new
 * NxConnection into the inherited DbConnection. BuildConnectionString produces an embedded-mode
 * string carrying the database name and credentials. Both DataReader overloads run SQL with the
 * configured command timeout.
 */
using System.Data;
using System.Data.Common;
using NexusDB.ADOProvider;
using Meta;

namespace MetaAdapter.Dbs.NexusDb;

public class NexusDbConn : Conn
{
	public NexusDbConn(ConnInfo info)
	{
		ConnectionInfo = info;
		Conn = new NxConnection();
		}

    protected override sealed string BuildConnectionString()
	{
		NxDbConnectionStringBuilder csb = new NxDbConnectionStringBuilder
			{
			Database = ConnectionInfo.Database,
			Embedded = true,
			Username = ConnectionInfo.Username,
			Password = ConnectionInfo.Password
			};

		return csb.ConnectionString;
	}

	/// <summary>
	/// This is a typed view of the inherited DbConnection; the getter casts, so it throws if
	/// another connection type was stored there.
	/// </summary>
	NxConnection Conn
		{
		get => (NxConnection)DbConnection;
		set => DbConnection = value;
		}


	public override IDataReader DataReader(string sql)
	{
		var cmd = new NxCommand(sql, Conn)
			{
			CommandTimeout = CommandTimeoutSeconds
			};
		var reader = cmd.ExecuteReader();
		return reader;
	}

	/// <summary>
	/// This overload passes the given behavior to ExecuteReader, which can change how the reader
	/// and connection behave once the reader is closed.
	/// </summary>
	public IDataReader DataReader(string sql, CommandBehavior behavior)
	{
		var cmd = new NxCommand(sql, Conn)
			{
			CommandTimeout = CommandTimeoutSeconds
			};
		var reader = cmd.ExecuteReader(behavior);
		return reader;
	}
}
