/*
 * Creates the virtual seeding server and names it by its database alone.
 */
using Meta;
using Meta.Engines;
using Meta.Interfaces;

namespace MetaAdapter.Dbs.VirtualSeeding;

/// <summary>
/// Server for Virtual Seeding.
/// Uses <see cref="VirtualSeedingEngine"/> and
/// <see cref="VirtualSeedingConn"/>.
/// </summary>
public class VirtualSeedingServer : Server
{
    public VirtualSeedingServer(ConnInfo info) : base(new VirtualSeedingEngine())
    {
        Connection = new VirtualSeedingConn(info);
    }

    public override string Name => @"virtual-seeding://" + Connection.ConnectionInfo.Database;
}
