/*
 * A connection for DBF tables whose constructor stores the given ConnInfo in ConnectionInfo; that
 * info's Database field is what DbfDatabase later reads as its folder path.
 */
using System;
using System.Data;
using System.Data.Odbc;

namespace MetaAdapter.Dbs.Dbf
{
    using Meta;

    public class DbfConn : Conn
    {
        public DbfConn(ConnInfo info)
        {
            this.ConnectionInfo = info;
        }

        public override IDataReader DataReader(string sql)
        {
            throw new NotImplementedException();
        }

        protected override string BuildConnectionString()
        {
            throw new NotImplementedException();
        }
    }
}
