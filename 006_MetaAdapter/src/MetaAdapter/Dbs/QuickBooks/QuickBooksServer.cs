/*
 * The ODBC server that QuickBooksDatabase builds: the QuickBooks engine with a
 * QuickBooksConn, as FileMakerServer does for FileMaker.
 */
using Meta;
using Meta.Engines;
using MetaAdapter.Dbs.Odbc;

namespace MetaAdapter.Dbs.QuickBooks;

public class QuickBooksServer : OdbcServer
{
    public QuickBooksServer(ConnInfo info) : base(info, new QuickBooksEngine()) => Connection = new QuickBooksConn(info);
}
