/*
 * Wraps a Devart Oracle connection and turns Oracle connection strings into ConnInfo settings. The
 * constructor applies the wallet location before it builds the connection, and commands reuse that
 * connection with the configured timeout. FromConnString reads either a connect descriptor,
 * recognised by a resolved prefix, or a host[:port]/database server value, and it also reads the
 * connection mode.
 */
using System.Data;
using System.Data.Common;using Meta;

using Meta.Interfaces;
using Util.Extensions;
using OracleCommand = Devart.Data.Oracle.OracleCommand;
using OracleConnection = Devart.Data.Oracle.OracleConnection;
using OracleConnectionStringBuilder = Devart.Data.Oracle.OracleConnectionStringBuilder;
namespace MetaAdapter.Dbs.Oracle;

public class OracleConn : Conn
{
	public OracleConn(ConnInfo info)
	{
		ConnectionInfo = info;
		// A null info leaves NativeConnection unset, so creating a command afterwards cannot
		// succeed.
		if (ConnectionInfo != null)
		{
			// WalletLocation is static, so it applies to every connection in the process, and the
			// last one set wins.
			if (info.OracleWalletLocation.HasContent()) Devart.Data.Oracle.DirectUtils.WalletLocation = info.OracleWalletLocation;
			NativeConnection = new OracleConnection(BuildConnectionString());
		}
	}
	public DbConnection NativeConnection
	{
		get => DbConnection;
		set => DbConnection = value;
	}
	protected sealed override string BuildConnectionString() => OracleServer.GetConnectionString(ConnectionInfo);
	public override IDataReader DataReader(string sql) => CreateCommand(sql).ExecuteReader();
	public IDataReader DataReader(string sql, CommandBehavior behavior) => CreateCommand(sql).ExecuteReader(behavior);
	/// <summary>
	/// The cast throws InvalidCastException if the setter was given a DbConnection that is not an
	/// OracleConnection.
	/// </summary>
	private DbCommand CreateCommand(string sql) => new OracleCommand(sql, (OracleConnection)NativeConnection) { CommandTimeout = CommandTimeoutSeconds };

	/// <summary>
	///   Parses an Oracle connection string and returns a ConnInfo populated with the extracted values.
	/// </summary>
	public static ConnInfo FromConnString(string connString)
	{
		OracleConnectionStringBuilder csb = new OracleConnectionStringBuilder(connString);
		string host = csb.Server ?? string.Empty;

		// --- Parse host, port, database (service name or SID) ---
		string serverPart;
		string database = string.Empty;
		string sidPart = string.Empty;
		// A port left at 0 becomes 1521 in the result.
		int port = 0; // 0 means use default
		Meta.OracleServiceSidMode sidMode = OracleServiceSidMode.Sid;

		if (host.StartsWith(StringResolver.GetString(1332343623), StringComparison.Ordinal))
		{
			// In the descriptor form, Database stays empty, and the SID or service name goes into
			// the SID fields instead.
			serverPart = ExtractDescriptor(host, StringResolver.GetString(1332302422));
			// A missing or non-numeric port keeps 0.
			if (int.TryParse(ExtractDescriptor(host, StringResolver.GetString(1332303343)), out int ep))
				port = ep;
			string sidValue = ExtractDescriptor(host, StringResolver.GetString(1332467303));
			string svcValue = ExtractDescriptor(host, StringResolver.GetString(1332467321));
			// When both a SID and a service name are present, the SID wins.
			if (sidValue.Length > 0)
			{
				sidPart = sidValue;
				sidMode = OracleServiceSidMode.Sid;
			}
			else if (svcValue.Length > 0)
			{
				sidPart = svcValue;
				sidMode = OracleServiceSidMode.ServiceName;
			}
		}
		else
		{
			// For example, "db1:1522/ORCL" gives server db1, port 1522 and database ORCL.
			int slashIdx = host.IndexOf('/');
			if (slashIdx >= 0)
			{
				database = host.Substring(slashIdx + 1).Trim();
				string hostPort = host.Substring(0, slashIdx);
				int colonIdx = hostPort.IndexOf(':');
				if (colonIdx >= 0)
				{
					serverPart = hostPort.Substring(0, colonIdx);
					// A failed parse leaves port at 0, which later becomes 1521.
					int.TryParse(hostPort.Substring(colonIdx + 1), out port);
				}
				else
				{
					serverPart = hostPort;
				}
			}
			else
			{
				// With no slash, the whole value is the server, and the port defaults.
				serverPart = host;
			}
		}

		// --- Extract connection mode ---
		Meta.OracleConnectionMode connMode = Meta.OracleConnectionMode.Default;
		// Values that match neither mode keep Default.
		string? rawMode = csb.ContainsKey(StringResolver.GetString(1332467204)) ? csb[StringResolver.GetString(1332467204)]?.ToString() : null;
		if (!string.IsNullOrWhiteSpace(rawMode))
		{
			if (rawMode.Equals(StringResolver.GetString(1332467223), StringComparison.OrdinalIgnoreCase))
				connMode = Meta.OracleConnectionMode.SysDba;
			else if (rawMode.Equals(StringResolver.GetString(1332467236), StringComparison.OrdinalIgnoreCase))
				connMode = Meta.OracleConnectionMode.SysOper;
		}
		ConnInfo result = new ConnInfo(EngineType.Oracle)
		{
			Username = csb.UserId,
			Password = csb.Password,
			Server = serverPart,
			Port = port == 0 ? 1521 : port,
			Database = database,
			OracleConnMode = connMode
		};
		if (sidPart.Length > 0)
		{
			// The SID fields are set only from a descriptor, so the plain form never fills them.
			result = result with { OracleSid = sidPart, OracleSidMode = sidMode };
		}
		return result;
	}

	/// <summary>
	///   Extracts the value of a named parameter from an Oracle connect descriptor.
	/// </summary>
	private static string ExtractDescriptor(string descriptor, string key)
	{
		// Only the first case-insensitive match is used. Every path inside the loop returns, so
		// the loop runs at most once.
		int start = descriptor.IndexOf(StringResolver.GetString(1332343623) + key, StringComparison.OrdinalIgnoreCase);
		while (start >= 0)
		{
			int eqIdx = descriptor.IndexOf('=', start);
			if (eqIdx < 0) return string.Empty;
			int valueStart = eqIdx + 1;
			while (valueStart < descriptor.Length && char.IsWhiteSpace(descriptor[valueStart])) valueStart++;
			// The value ends at the first closing parenthesis, so a nested value is cut short at
			// its inner ")".
			int end = descriptor.IndexOf(')', valueStart);
			if (end < 0) return string.Empty;
			return descriptor.Substring(valueStart, end - valueStart).Trim();
		}
		return string.Empty;
	}
}
