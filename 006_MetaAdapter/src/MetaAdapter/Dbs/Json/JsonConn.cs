/*
 * Connection for JSON sources that only stores the connection info. Building a connection string
 * or opening a reader always throws NotSupportedException.
 */
namespace MetaAdapter.Dbs.Json;

using System;
using System.Data;
using Meta;

public class JsonConn : Conn
{
    public JsonConn(ConnInfo info)
    {
        ConnectionInfo = info;
    }

    protected override string BuildConnectionString()
    {
        throw new NotSupportedException();
    }

    public override IDataReader DataReader(string sql)
    {
        throw new NotSupportedException();
    }
}
