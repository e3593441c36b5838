/*
 * The Oracle server that OracleDatabase and OracleConn stand on: it pairs the Oracle engine with one
 * OracleConn, and builds the provider's connection string from the connection settings in the
 * host[:port]/SID form that OracleConn.FromConnString reads back.
 */
using Meta;
using Meta.Engines;
using OracleConnectionStringBuilder = Devart.Data.Oracle.OracleConnectionStringBuilder;

namespace MetaAdapter.Dbs.Oracle;

public class OracleServer : Server
{
	public OracleServer(ConnInfo info) : base(new OracleEngine()) => Connection = new OracleConn(info);

	public static string GetConnectionString(ConnInfo info)
	{
		var host = info.Server ?? string.Empty;
		if (info.Port > 0) host += ":" + info.Port;
		if (!string.IsNullOrEmpty(info.OracleSid)) host += "/" + info.OracleSid;
		var csb = new OracleConnectionStringBuilder
		{
			Server = host,
			UserId = info.Username ?? string.Empty,
			Password = info.Password ?? string.Empty,
		};
		return csb.ConnectionString;
	}
}
