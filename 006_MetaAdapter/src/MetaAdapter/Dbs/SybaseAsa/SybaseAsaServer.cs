/*
 * Gives the Sybase ASA server a lazily created connection and a user@host display name taken from
 * ServerConn.
 */
using Meta;
using Meta.Interfaces;

using Meta.Engines;
namespace MetaAdapter.Dbs.SybaseAsa;

public partial class SybaseAsaServer : Server
{
    // The constructor SybaseAsaDatabase calls; Name reads the settings it was made
    // from (ServerConn), and the connection is made when first asked for.
    public SybaseAsaServer(ConnInfo info) : base(new SybaseAsaEngine())
    {
        ServerConn = info;
        _connectionLazy = new Lazy<Conn>(() => new SybaseAsaConn(info));
    }

    private ConnInfo ServerConn { get; }

    public override Conn Connection => _connectionLazy.Value;

    /// <summary>
    /// An empty server reads as localhost, and the SSH host replaces it when SSH is on.
    /// </summary>
    public override string Name
    {
        get
        {
            var dbserver
                = string.IsNullOrEmpty(ServerConn.Server) ? @"localhost" : ServerConn.Server;
            if (ServerConn.UseSsh)
            {
                dbserver = ServerConn.SshServer;
            }

            return ServerConn.Username + @"@" + dbserver;
        }
    }
}
