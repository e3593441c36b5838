/*
 * A connection that only carries connection info; building a connection string or running SQL
 * throws NotSupportedException.
 */
using System;
using System.Data;
using Meta;

namespace MetaAdapter.Dbs.Csv;

public class CsvConn : Conn
{
    public CsvConn(ConnInfo info) { this.ConnectionInfo = info; }
    
    protected override string BuildConnectionString() => throw new NotSupportedException();

    public override IDataReader DataReader(string sql) => throw new NotSupportedException();
}
