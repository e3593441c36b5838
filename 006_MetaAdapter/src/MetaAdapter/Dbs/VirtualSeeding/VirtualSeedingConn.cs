/*
 * A connection for the generated test-data target that only stores the given ConnInfo.
 */
using System.Data;
using Meta;

namespace MetaAdapter.Dbs.VirtualSeeding;

public class VirtualSeedingConn : Conn
{
    public VirtualSeedingConn(ConnInfo info)
    {
        ConnectionInfo = info;
    }

    // Conn's hooks; like the other in-process engines there is no connection string or SQL.
    protected override string BuildConnectionString() => throw new NotSupportedException();

    public override IDataReader DataReader(string sql) => throw new NotSupportedException();
}
