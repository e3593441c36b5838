/*
 * Connection for the spreadsheet engine; the constructor only stores the given connection info as
 * ConnectionInfo.
 */
using System.Data;
using Meta;

namespace MetaAdapter.Dbs.Excel;

public class ExcelConn : Conn
{
    
    public ExcelConn(ConnInfo info)
    {
        ConnectionInfo = info;
    }

    public override IDataReader DataReader(string sql)
    {
        throw new System.NotImplementedException();
    }

    protected override string BuildConnectionString()
    {
        throw new System.NotImplementedException();
    }
}
