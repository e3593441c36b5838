/*
 * The constructor CsvDatabase calls: a CSV server for the settings, whose one
 * connection (a CsvConn) is made when first asked for.
 */
using Meta;
using Meta.Engines;

namespace MetaAdapter.Dbs.Csv;

public partial class CsvServer
{
    public CsvServer(ConnInfo info) : base(new CsvEngine())
    {
        _connectionLazy = new Lazy<Conn>(() => new CsvConn(info));
    }
}
