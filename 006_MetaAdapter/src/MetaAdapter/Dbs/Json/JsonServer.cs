/*
 * JSON source served through a JsonConn and named after the file name in its caption.
 */
using Meta;
using Meta.Engines;
namespace MetaAdapter.Dbs.Json;

public class JsonServer : Server
{
	public JsonServer(ConnInfo info) : base(new JsonEngine()) => Connection = new JsonConn(info);

	public override string Name => Path.GetFileName(Connection.ConnectionInfo.Caption);
}
