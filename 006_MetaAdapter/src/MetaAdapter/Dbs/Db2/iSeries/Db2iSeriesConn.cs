/*
 * Builds the OLE DB connection string for a DB2 iSeries connection from ConnInfo.
 * BuildConnectionString passes it to the OleDbConn base, and the static GetConnectionString can be
 * called without an instance.
 */
using System.Data.OleDb;
using System.Runtime.Versioning;
using MetaAdapter.Dbs.OleDb;
using Meta;

namespace MetaAdapter.Dbs.Db2.iSeries;

[SupportedOSPlatform("Windows")]
public class Db2iSeriesConn : OleDbConn
{
	public Db2iSeriesConn(ConnInfo info)
		: base(info)
	{
		ConnectionInfo = info;
		NativeConnection = new OleDbConnection();
	}

	protected sealed override string BuildConnectionString() => GetConnectionString(ConnectionInfo);

	public static string GetConnectionString(ConnInfo info)
	{
		// Over SSH the string points at the local forwarding port rather than the remote port.
		int port = info.UseSsh ? info.SshLocalForwardingPort : info.Port;
		// Over SSH the configured server is replaced by a fixed resolved host value.
		string server = info.UseSsh ? StringResolver.GetString(1332333694) : info.Server;

		// The certificate segment is an empty string unless Encrypted is set.
		var sslCert = info.Encrypted ? 
			$"{StringResolver.GetString(1332236947)}{QuoteValue(info.SslCertificate)}" : 
			string.Empty;

		// The pieces are joined in a fixed order, with the certificate segment always last.
		return StringResolver.GetString(1332237132) + QuoteValue(server) +
			StringResolver.GetString(1332237061) + port +
			StringResolver.GetString(1332237074) + QuoteValue(info.Database) +
			StringResolver.GetString(1332237114) + QuoteValue(info.Username) +
			StringResolver.GetString(1332243389) + QuoteValue(info.Password) +
			StringResolver.GetString(1332330969) + sslCert;
	}
}
