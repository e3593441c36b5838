/*
 * The ODBC server that ProgressDatabase builds: the Progress engine with a
 * ProgressConn, as FileMakerServer does for FileMaker.
 */
using Meta;
using Meta.Engines;
using MetaAdapter.Dbs.Odbc;

namespace MetaAdapter.Dbs.Progress;

public class ProgressServer : OdbcServer
{
    public ProgressServer(ConnInfo info) : base(info, new ProgressEngine()) => Connection = new ProgressConn(info);
}
