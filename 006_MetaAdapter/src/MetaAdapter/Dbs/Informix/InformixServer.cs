/*
 * Informix server using an InformixConn, whose Name joins the user name, a resolved separator and
 * the server.
 */
using Meta;
using Meta.Engines;
namespace MetaAdapter.Dbs.Informix;

/// <summary>
/// Implementation of <see cref="Server"/> class for Informix database.
/// </summary>
public class InformixServer : Server
{
	public InformixServer(ConnInfo info) : base(new InformixEngine()) => Connection = new InformixConn(info);

	public override string Name
	{
        get
		{
            var conn = Connection.ConnectionInfo;
            
			// An empty Server falls back to a resolved default. With SSH enabled, the SSH server
			// replaces whichever value was chosen.
			string server = string.IsNullOrEmpty(conn.Server) ? StringResolver.GetString(1332333694) : conn.Server;
            
			if (conn.UseSsh)
			{
				server = conn.SshServer;
			}

			return conn.Username + StringResolver.GetString(1332330438) + server;
        }
    }
}
