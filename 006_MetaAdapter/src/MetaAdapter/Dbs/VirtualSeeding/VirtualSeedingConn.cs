/*
 * A connection for the generated test-data target that only stores the given ConnInfo.
 */
using Meta;

namespace MetaAdapter.Dbs.VirtualSeeding;

public class VirtualSeedingConn : Conn
{
    public VirtualSeedingConn(ConnInfo info)
    {
        ConnectionInfo = info;
    }
}
