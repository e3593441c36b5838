/*
 * Wraps a Pervasive PSQL connection: the constructor stores the connection info, builds a provider
 * connection string from it and creates the PsqlConnection, which the reader methods then run
 * commands against with the shared command timeout.
 */
using System.Data;
using System.Data.Common;
using Meta;
using Meta.Interfaces;
using Meta.Model;
using Pervasive.Data.SqlClient;
using Util;
using Util.Extensions;

namespace MetaAdapter.Dbs.Pervasive
{
	public class PervasiveConn : Meta.Conn
	{
		public PervasiveConn(ConnInfo info)
		{
			// Must be set before BuildConnectionString, which reads every setting from
			// ConnectionInfo.
			ConnectionInfo = info;
			var strConnection = BuildConnectionString();
			DbConnection = new PsqlConnection(strConnection);
		}

		protected sealed override string BuildConnectionString()
		{
			// With SSH the connection goes to the loopback address on the local forwarding port,
			// which the tunnel carries on to the server; otherwise the configured server and port
			// are used.
			var port = ConnectionInfo.UseSsh ? ConnectionInfo.SshLocalForwardingPort : ConnectionInfo.Port;
			return BuildConnectionString(ConnectionInfo.UseSsh ? "127.0.0.1" : ConnectionInfo.Server,
				port, ConnectionInfo.Username,
				ConnectionInfo.Password, ConnectionInfo.Database, ConnectionInfo.Charset, ConnectionTimeoutSeconds);
		}

		private static string BuildConnectionString(string server, int port, string username, string password, string database,
			string charset, int timeout)
		{
			var builder = new PsqlConnectionStringBuilder
			{
				Host = server,
				Port = port,
				UserID = username,
				Password = password,
				ServerDSN = database,
				ConnectionTimeout = timeout,
			};

			if (charset.HasContent())
			{
				builder.Encoding = charset;
			}

			return builder.ConnectionString;
		}
		private PsqlConnection NativeConnection => (PsqlConnection)DbConnection;

		public override IDataReader DataReader(string sql)
		{
			var comm = new PsqlCommand(sql, NativeConnection) { CommandTimeout = CommandTimeoutSeconds };
			return comm.ExecuteReader();
		}
		public IDataReader DataReader(string sql, CommandBehavior behavior)
		{
			var comm = new PsqlCommand(sql, NativeConnection) { CommandTimeout = CommandTimeoutSeconds };
			return comm.ExecuteReader(behavior);
		}
	}
}
