/*
 * InterBase server using an InterbaseConn, named as user name, a resolved separator and the
 * server. A resolved default stands in when Server is empty.
 */
using Meta;
using Meta.Engines;
namespace MetaAdapter.Dbs.InterBase;

public class InterbaseServer : Server
{
	public InterbaseServer(ConnInfo info) : base(new InterbaseEngine()) => Connection = new InterbaseConn(info);

	public override string Name
	{
		get
		{
			var conn = Connection.ConnectionInfo;

			string server = string.IsNullOrEmpty(conn.Server) ? StringResolver.GetString(1332333694) : conn.Server;
			return conn.Username + StringResolver.GetString(1332330438) + server;
        }
	}
}
