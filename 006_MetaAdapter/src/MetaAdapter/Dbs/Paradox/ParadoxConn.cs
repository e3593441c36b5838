/*
 * Holds the ConnInfo for a Paradox server; asking for a SQL data reader or a connection string
 * throws NotSupportedException.
 */
using System;
using System.Data;
namespace MetaAdapter.Dbs.Paradox;

public class ParadoxConn : Meta.Conn
{
    public ParadoxConn(Meta.ConnInfo info)
    {
        ConnectionInfo = info;
    }

    public override IDataReader DataReader(string sql) => throw new NotSupportedException();

    protected override string BuildConnectionString() => throw new NotSupportedException();
}
