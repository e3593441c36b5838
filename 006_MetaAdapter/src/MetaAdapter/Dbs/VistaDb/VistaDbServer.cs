/*
 * Creates the VistaDB server with its engine and connection, and names it user@host for display.
 */
using Meta;
using Meta.Engines;
using Meta.Interfaces;

namespace MetaAdapter.Dbs.VistaDb;

public class VistaDbServer : Server
{
    public VistaDbServer(ConnInfo info) : base(new VistaDbEngine())
    {
        Connection = new VistaDbConn(info);
    }

    /// <summary>
    /// An empty server shows as localhost, and the SSH host replaces it when SSH is used.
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
