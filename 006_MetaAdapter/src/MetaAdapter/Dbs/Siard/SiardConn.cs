/*
 * A connection for SIARD targets that only stores connection info; reading data and building a
 * connection string both throw NotSupportedException.
 */
using System.Data;
using Meta;

namespace MetaAdapter.Dbs.Siard;

public class SiardConn : Conn
{
    public SiardConn(ConnInfo info)
    {
        ConnectionInfo = info;
    }

    public override IDataReader DataReader(string sql) => throw new NotSupportedException();

    protected override string BuildConnectionString() => throw new NotSupportedException();
}
