/*
 * Creates the Sybase IQ server with its engine and connection, and forms a user@host display name.
 */
using Meta;
using Meta.Engines;
using Meta.Interfaces;

namespace MetaAdapter.Dbs.SybaseIq;

public class SybaseIqServer : Server
{
    public SybaseIqServer(ConnInfo info) : base(new SybaseIqEngine())
    {
        Connection = new SybaseIqConn(info);
    }

    public override string Name
    {
        get
        {
            var info = Connection.ConnectionInfo;
            var dbserver
                = string.IsNullOrEmpty(info?.Server) ? @"localhost" : info.Server;
            return info?.Username + @"@" + dbserver;
        }
    }
}
