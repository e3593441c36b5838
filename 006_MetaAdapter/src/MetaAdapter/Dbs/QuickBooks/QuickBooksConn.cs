/*
 * QuickBooks connection that takes all its behaviour from OdbcConn.
 */
using Meta;
using MetaAdapter.Dbs.Odbc;

namespace MetaAdapter.Dbs.QuickBooks
{
    public class QuickBooksConn : OdbcConn
    {
        public QuickBooksConn(ConnInfo info) : base(info)
        {
                
        }
    }
}
