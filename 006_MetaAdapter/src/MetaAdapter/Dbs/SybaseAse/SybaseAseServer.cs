/*
 * Creates the Sybase ASE server with its engine and connection, and forms a user@host display
 * name.
 */
using Meta;
using Meta.Engines;
using Meta.Interfaces;

namespace MetaAdapter.Dbs.SybaseAse;

public class SybaseAseServer : Server
{
    public SybaseAseServer(ConnInfo info) : base(new SybaseAseEngine())
    {
        Connection = new SybaseAseConn(info);
    }

    /// <summary>
    /// Falls back to localhost when no server is set, and shows the SSH host instead when SSH is
    /// used.
    /// </summary>
    public override string Name
    {
        get
        {
            var info = Connection.ConnectionInfo;
            var dbserver
                = string.IsNullOrEmpty(info.Server) ? @"localhost" : info.Server;
            if (info.UseSsh)
            {
                dbserver = info.SshServer;
            }

            return info.Username + @"@" + dbserver;
        }
    }
}
