/*
 * SQLBase server backed by GuptaSqlBaseConn and named after its database. It builds TCP connection
 * strings with autocommit on and a fixed isolation level from separate parts.
 */
using Gupta.SQLBase.Data;

using Meta;
using Meta.Engines;
namespace MetaAdapter.Dbs.GuptaSqlBase;

public class GuptaSqlBaseServer : Server
{
	public GuptaSqlBaseServer(ConnInfo info) : base(new GuptaSqlBaseEngine()) => 
		Connection = new GuptaSqlBaseConn(info);

	public static string GetConnectionString(string server, string database, string username, string password, int port, int timeoutSeconds)
	{
		// The server text is split into host and server name. When that fails, both stay empty and
		// are still written to the builder.
		TrySplitHostAndServerName(server, out string host, out string serverName);

		var builder = new SQLBaseConnectionStringBuilder
		{
			User = username,
			Password = password,
			InitialCatalog = database,
			IsolationLevel = StringResolver.GetString(1332292823),
			DataSource = host,
			ServerName = serverName,
			Port = (ushort)port,
			Transport = Transports.TCP,
			AutoCommit = true,
		};

		return builder.ConnectionString;
	}

	/// <summary>
	/// Expects "serverName,host" with spaces trimmed, so "SRV1, hostA" gives serverName "SRV1" and
	/// host "hostA".
	/// </summary>
	public static void TrySplitHostAndServerName(string server, out string host, out string serverName)
	{
		host = string.Empty;
		serverName = string.Empty;

		if (!string.IsNullOrEmpty(server))
		{
			var split = server.Split(',');

			// Null or empty input, input with no comma and input with two or more commas all leave
			// both outputs empty.
			if (split.Length != 2)
			{
				return;
			}

			serverName = split[0].Trim();
			host = split[1].Trim();
		}
	}
	public override string Name => Connection.ConnectionInfo.Database;
}
