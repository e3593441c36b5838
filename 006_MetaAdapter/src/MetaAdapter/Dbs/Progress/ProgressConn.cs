/*
 * Progress connection that uses OdbcConn behaviour unchanged.
 */
using Meta;
using MetaAdapter.Dbs.Odbc;

namespace MetaAdapter.Dbs.Progress
{
    public class ProgressConn : OdbcConn
    {
        public ProgressConn(ConnInfo info) : base(info)
        {
        }
    }
}
