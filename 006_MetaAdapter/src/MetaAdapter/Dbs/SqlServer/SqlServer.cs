/*
 * Adapts the toolkit's server abstraction to Microsoft SQL Server. The constructors wrap a
 * SqlConn, and the overrides turn version numbers into product names and data values into SQL
 * literals. Static helpers build the client connection string and derive a display name from the
 * connection's ConnInfo. ServerInstances merges a network broadcast with several local sources
 * (SMO enumeration, WMI under both provider architectures and two registry reads) into one sorted,
 * de-duplicated list. That list is cached in a static field for the life of the process.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Meta;
using Meta.Interfaces;
using Util.Extensions;
using Microsoft.Win32;

namespace MetaAdapter.Dbs.SqlServer;

#nullable enable
#pragma warning disable CA1303

/// <summary>
/// Represents a Microsoft SQL Server
/// </summary>
public class SqlServer : Server
{
	/// <summary>
	/// Cache filled on the first ServerInstances call and returned unchanged afterwards; null means
	/// discovery has not run yet.
	/// </summary>
	private static string[]? _serverInstances;

	/// <summary>Constructor</summary>
	public SqlServer(ConnInfo info, IEngine engine)
		: base(engine) => Connection = new SqlConn(info);

	/// <summary>Constructor</summary>
	public SqlServer(string connString, IEngine engine)
		: base(engine) => Connection = new SqlConn(connString);

	/// <summary>
	/// Create a SqlServer instance from a ConnInfo instance
	/// </summary>
	/// <param name="info">A ConnInfo instance</param>
	public SqlServer(ConnInfo info)
		: this(info, new Meta.Engines.SqlServerEngine())
	{
	}

	/// <summary>
	/// The friendly name of the server version, e.g. "Sql Server 2005"
	/// </summary>
	public override string FriendlyVersion => MajorVersion switch
	{
		0 => string.Empty,
		8 => "Sql Server 2000",
		9 => "Sql Server 2005",
		10 => MinorVersion == 50 ? "Sql Server 2008 R2" : "Sql Server 2008",
		11 => "Sql Server 2012",
		12 => "Sql Server 2014",
		13 => "Sql Server 2016",
		_ => MajorVersion.ToString()
	};

	/// <summary>
	/// Format a DATETIME data value
	/// </summary>
	/// <remarks>
	/// SQL server has limited range of supported dates
	/// </remarks>
	protected override string SqlFormatDateTime(object data)
	{
		// Converting first lets any value that Convert.ToDateTime accepts be formatted, not only
		// DateTime instances.
		var d = Convert.ToDateTime(data);
		var fi = new System.Globalization.DateTimeFormatInfo
		{
			DateSeparator = "-",
			TimeSeparator = ":",
			ShortDatePattern = "yyyy-MM-dd",
			ShortTimePattern = "HH:mm:ss.fff",
			LongTimePattern = "HH:mm:ss.fff"
		};
		// Years before 1753 are moved to 1753, keeping the month, day (limited to the days of that
		// month in 1753) and time, because earlier dates fall outside SQL Server's DATETIME range;
		// the text is wrapped in single quotes as a string literal.
		return "'" + Convert.ToString(d.Year < 1753 ? new DateTime(1753, d.Month, Math.Min(d.Day, DateTime.DaysInMonth(1753, d.Month)), d.Hour, d.Minute, d.Second, d.Millisecond) : d, fi) + "'";
	}

	/// <summary>
	/// Format a DATE data value
	/// </summary>
	protected override string SqlFormatDate(object data)
	{
		// Formats through IFormattable as eight unseparated digits (year, then month, then day)
		// inside single quotes.
		return $"'{data:yyyyMMdd}'";
	}

	/// <summary>
	/// Translate a parameter value
	/// </summary>
	public override string SqlParameter(ColumnType columnType, object data)
	{
		// Database nulls become the bare keyword null before any type-specific quoting is applied.
		if (data is DBNull)
			return $"null";
		// The base class produces the quoted literal, and the cases below only adjust it.
		var s = base.SqlParameter(columnType, data);
		switch (columnType)
		{
			case ColumnType.CHAR:
			case ColumnType.VARCHAR:
			case ColumnType.VARCHARMAX_mssql:
			case ColumnType.NCHAR:
			case ColumnType.NVARCHAR:
			case ColumnType.NVARCHARMAX_mssql:
			case ColumnType.TINYTEXT_mysql:
			case ColumnType.TEXT:
			case ColumnType.MEDIUMTEXT_mysql:
			case ColumnType.LONGTEXT_mysql:
			case ColumnType.NTEXT:
			case ColumnType.XML:
			case ColumnType.ENUM:
			case ColumnType.SET_mysql:
				// Prefixing N makes the literal Unicode, so base output 'abc' becomes N'abc' and
				// non-ASCII characters survive in every text-like type listed above.
				return $"N{s}";
			case ColumnType.BIT:
				// Bit values ignore the base result and are formatted from the raw data by
				// EnsureProperBitFormat.
				return EnsureProperBitFormat(data);
		}
		return s;
	}

	/// <summary>
	/// Build a connection string.
	/// </summary>
	public static string GetConnectionString(ConnInfo info, int timeoutSeconds)
	{
		// Maps the ConnInfo fields onto the parameters of the full overload.
		return GetConnectionString(info.Server,
			info.SqlServerAuthenticationType,
			info.Username,
			info.Password,
			info.Database,
			info.Port,
			timeoutSeconds);
	}

	/// <summary>
	/// Build a connection string.
	/// </summary>
	public static string GetConnectionString(
		string server,
		SqlServerAuthenticationType auth,
		string username,
		string password,
		string database,
		int port,
		int connectionTimeoutSeconds)
	{
		// The port is appended only when it is positive and not 1433, so server "db1" with port
		// 1500 gives "db1,1500", while port 0 or 1433 leaves "db1"; null server, user, password
		// and database become empty strings. Integrated security is on only for Windows
		// authentication, encryption is mandatory, and pooling is off, so each connection opens
		// its own session.
		var builder = new Microsoft.Data.SqlClient.SqlConnectionStringBuilder
		{
			DataSource = port > 0 && port != 1433 ? $"{server},{port}" : server ?? string.Empty,
			IntegratedSecurity = auth == SqlServerAuthenticationType.Windows,
			UserID = username ?? string.Empty,
			Password = password ?? string.Empty,
			InitialCatalog = database ?? string.Empty,
			ConnectTimeout = connectionTimeoutSeconds,
			Encrypt = Microsoft.Data.SqlClient.SqlConnectionEncryptOption.Mandatory,
			Pooling = false
		};

		var result = builder.ConnectionString;
		// The SqlPassword authentication keyword is appended to the builder's output only in debug
		// builds running on macOS.
		if (Util.Helper.IsDebug)
		{
			result = OperatingSystem.IsMacOS()
				? result + ";Authentication=SqlPassword"
				: result;
		}

		return result;
	}

	/// <summary>
	/// Name of the remote database
	/// </summary>
	public override string Name
	{
		get
		{
			// With no connection there is nothing to describe, so the name is empty.
			if (Connection is null)
				return string.Empty;
			var info = Connection.ConnectionInfo;
			var server = string.IsNullOrEmpty(info.Server) ? "(local)" : info.Server;
			// Non-Windows logins show the user, so user "sa" with an empty server field reads
			// "sa@(local)"; Windows logins show the server alone.
			return info.SqlServerAuthenticationType != SqlServerAuthenticationType.Windows
				? info.Username + "@" + server
				: server;
		}
	}

	/// <summary>
	/// Get all instances for Sql Servers on the current computer.
	/// </summary>
	public static string[] ServerInstances()
	{
		if (_serverInstances == null)
		{
			var s = new List<string>();
			// Reading Instances triggers the browser's one-time broadcast on first use, so the
			// first call may wait for network responses.
			s.AddRange(SqlServerServerBrowser.Instances);
			s.AddRange(GetInstances());
			// Distinct uses the default ordinal comparison, so names that differ only in case stay
			// separate; the sorted array is cached and shared by all later callers.
			_serverInstances = s.Distinct().OrderBy(x => x).ToArray();
		}

		return _serverInstances;
	}

	private static IEnumerable<string> GetInstances()
    {
	    // Results are gathered from five sources in turn, each through a wrapper carrying the
	    // ExceptionHandling attribute; duplicates across sources are removed by the caller.
	    var result = new List<string>();
	    result.AddRange(GetSqlDataSourceEnumerator());
	    result.AddRange(Get32SqlServerInstances());
	    result.AddRange(Get64SqlServerInstances());
	    result.AddRange(GetLocalPostInstances());
	    result.AddRange(GetLocalPreInstance());
	    return result;
    }

    [Util.MethodBoundary.ExceptionHandling(LogException = false)]
    private static IEnumerable<string> GetSqlDataSourceEnumerator()
    {
	    return EnumSqlInstances();
    }

    /// <summary>
    /// The same WMI lookup runs with provider architecture 32 here and 64 below, and both result
    /// sets are kept.
    /// </summary>
    private static IEnumerable<string> Get32SqlServerInstances() => GetSqlServerInstances((Microsoft.SqlServer.Management.Smo.Wmi.ProviderArchitecture)32);

    private static IEnumerable<string> Get64SqlServerInstances() => GetSqlServerInstances((Microsoft.SqlServer.Management.Smo.Wmi.ProviderArchitecture)64);

    [Util.MethodBoundary.ExceptionHandling]
    private static IEnumerable<string> GetSqlServerInstances(Microsoft.SqlServer.Management.Smo.Wmi.ProviderArchitecture architecture)
    {
	    return GetServerInstances(architecture);
    }

    [Util.MethodBoundary.ExceptionHandling(LogException = false)]
    private static IEnumerable<string> GetLocalPostInstances()
    {
	    return _GetLocalPostInstances();
    }

    [Util.MethodBoundary.ExceptionHandling(LogException = false)]
    private static IEnumerable<string> GetLocalPreInstance()
    {
	    return _GetLocalPreInstance();
    }

    private static IEnumerable<string> JoinServerAndInstance(IEnumerable<string> instances)
    {
	    var serverName = Environment.MachineName;
	    // An empty name or the MSSQLSERVER default instance maps to the bare machine name; any
	    // other name is joined, so SQLEXPRESS on machine HOST gives HOST\SQLEXPRESS.
	    return instances.Select(x => string.IsNullOrEmpty(x) || x.EqualsSimple("MSSQLSERVER") ? serverName : $"{serverName}\\{x}");
    }

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
    private static IEnumerable<string> EnumSqlInstances()
    {
	    // Passing true restricts SMO's enumeration to local servers; each row's ServerName field
	    // is returned as is.
	    var instanceTable = Microsoft.SqlServer.Management.Smo.SmoApplication.EnumAvailableSqlServers(true);
	    var rows = instanceTable.Rows.Cast<DataRow>();
	    return rows.Select(r => r.Field<string>("ServerName"));
    }

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
    private static IEnumerable<string> GetServerInstances(Microsoft.SqlServer.Management.Smo.Wmi.ProviderArchitecture architecture)
    {
	    var ins = new Microsoft.SqlServer.Management.Smo.Wmi.ManagedComputer { ConnectionSettings = { ProviderArchitecture = architecture } };
	    var instances = ins.ServerInstances.Cast<Microsoft.SqlServer.Management.Smo.Wmi.ServerInstance>();
	    // Parent is the managed computer, so named instances become computer\instance, and the
	    // default or an unnamed instance becomes just the computer name.
	    return instances.Select(instance => !string.IsNullOrEmpty(instance.Name) && !instance.Name.EqualsSimple("MSSQLSERVER") ? $"{instance.Parent.Name}\\{instance.Name}" : instance.Parent.Name);
    }

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
    private static IEnumerable<string> _GetLocalPostInstances()
    {
	    string[]? result = null;
	    const string path = @"SOFTWARE\Microsoft\Microsoft SQL Server";
	    using (var key = Registry.LocalMachine.OpenSubKey(path))
	    {
		    if (key != null)
			    result = (string[]?)key.GetValue("InstalledInstances");
		    result ??= Array.Empty<string>();
	    }

		return JoinServerAndInstance(result);
    }

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
    private static IEnumerable<string> _GetLocalPreInstance()
    {
	    string[]? result = null;
	    const string path = @"SOFTWARE\Microsoft\Microsoft SQL Server\Instance Names\SQL";
	    using (var key = Registry.LocalMachine.OpenSubKey(path))
	    {
		    if (key != null)
			    result = key.GetValueNames();
		    result ??= Array.Empty<string>();
	    }

		return JoinServerAndInstance(result);
    }
}
