/*
 * Wraps a Firebird connection for the shared connection base, building its connection string from
 * the stored connection info at construction. Queries run on that one connection and come back as
 * readers. A static helper uses the same settings to create a new database file.
 */
using System.Data;
using System.Data.Common;
using Util.Extensions;
using FirebirdSql.Data.FirebirdClient;

namespace MetaAdapter.Dbs.Firebird;

public sealed class FirebirdConn : Meta.Conn {
	public FirebirdConn(Meta.ConnInfo info) {
		ConnectionInfo = info;
		DbConnection = new FbConnection(BuildConnectionString());
	}

	private FbConnection GetNativeConn() => (FbConnection)DbConnection;
	private void SetNativeConn(FbConnection a) => DbConnection = a;

	protected override string BuildConnectionString() {
		// A null or empty Server selects embedded mode through the configured client library; any
		// other value connects to that server and port.
		var hasServer = ConnectionInfo.Server.IsNullOrEmpty();

		var sb = new FbConnectionStringBuilder();

		if (hasServer) {
			sb.ServerType = FbServerType.Embedded;
			sb.ClientLibrary = ConnectionInfo.ClientLibrary;
		} else {
			sb.ServerType = FbServerType.Default;
			sb.DataSource = ConnectionInfo.Server;
			sb.Port = ConnectionInfo.Port;
		}
		sb.UserID = ConnectionInfo.Username;
		sb.Password = ConnectionInfo.Password;
		sb.Database = ConnectionInfo.Database;
		sb.Charset = ConnectionInfo.Charset;
		sb.Dialect = ConnectionInfo.FirebirdDialect;
		sb.Role = ConnectionInfo.Role;
		// Pooling is off, so closing this connection ends its session rather than returning it to
		// a pool.
		sb.Pooling = false;
		sb.ReturnRecordsAffected = false;

		return sb.ConnectionString;
	}

	public override IDataReader DataReader(string sql) {
		var a = new FbCommand() {
			CommandText = sql,
			Connection = GetNativeConn(),
			CommandTimeout = CommandTimeoutSeconds
		};

		return a.ExecuteReader();
	}

	public static void CreateDatabase(Meta.ConnInfo info) {
		var dbConn = new FirebirdConn(info);
		// Dialect is appended, and Character Set only when a charset is given.
		var sqlstmt = $"{dbConn.NativeConnectionString};Dialect={info.FirebirdDialect}";

		if (info.Charset.HasContent()) sqlstmt += $";Character Set={info.Charset}";

		// With overwrite false, an existing database file is not replaced.
		FbConnection.CreateDatabase(sqlstmt, pageSize: 4096, forcedWrites: true, overwrite: false);
	}
}
