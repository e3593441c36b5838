/*
 * Wraps a SiardConn built from connection info under the Siard engine; its name is the caption's
 * file name.
 */
using System.IO;
using Meta;

namespace MetaAdapter.Dbs.Siard;

public class SiardServer : Server
{
    public SiardServer(ConnInfo info) : base(new Meta.Databases.Siard.SiardEngine())
    {
        this.Connection = new SiardConn(info);
    }

    public override string Name => Path.GetFileName(this.Connection.ConnectionInfo.Caption);
}
