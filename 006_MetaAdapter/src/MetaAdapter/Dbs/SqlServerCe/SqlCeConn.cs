/*
 * Connects to SQL Server Compact. The constructor stores the ConnInfo and builds a SqlCeConnection
 * from a string assembled from its Database, Password and MaxDatabaseSize fields. DataReader runs
 * queries through a new SqlCeCommand on that connection, using the configured timeout.
 */
using System.Collections.Immutable;
using System.Data;
using System.Data.SqlServerCe;
using Meta;
using Util.Extensions;

namespace MetaAdapter.Dbs.SqlServerCe;

/// <summary>
/// A connection object for Microsoft SQL Server Ce
/// </summary>
public class SqlCeConn : Conn
{
	/// <summary>
	/// Constructor.
	/// </summary>
	/// <param name="info">ConnInfo containing database information</param>
	public SqlCeConn(ConnInfo info)
	{
		ConnectionInfo = info;
		// Because BuildConnectionString is sealed, subclasses cannot change what this constructor
		// call produces.
		NativeConnection = new SqlCeConnection(BuildConnectionString());
	}

	/// <summary>
	/// Build a connection string.
	/// </summary>
	/// <returns>Connection string</returns>
	protected sealed override string BuildConnectionString()
	{
		// Optional parts are null when unset and vanish in the interpolation, so database x.sdf
		// with size 256 and no password gives Data Source=x.sdf;Max Database Size=256.
		var max = ConnectionInfo.MaxDatabaseSize == 0
			? null
			: $";Max Database Size={ConnectionInfo.MaxDatabaseSize}";
		var pwd = ConnectionInfo.Password.IsNullOrEmpty() ? null : $";Password={QuoteValue(ConnectionInfo.Password)}";
		return $"Data Source={QuoteValue(ConnectionInfo.Database)}{pwd}{max}";
	}

	/// <summary>
	/// Get the connection string
	/// </summary>
	public string GetConnectionString()
	{
		// Returns the same string the native connection was built from, as long as ConnectionInfo
		// has not changed since.
		return BuildConnectionString();
	}

	/// <summary>
	/// Native connection object
	/// </summary>
	public SqlCeConnection NativeConnection
	{
		get => (SqlCeConnection)DbConnection;
		set => DbConnection = value;
	}

	/// <summary>
	/// Executes the query and returns a data reader.
	/// </summary>
	/// <param name="sql">SQL text to execute query.</param>
	/// <returns>DataReader with the results of the query.</returns>
	public override IDataReader DataReader(string sql)
		=> new SqlCeCommand(sql, NativeConnection) { CommandTimeout = CommandTimeoutSeconds }.ExecuteReader();
}
