/*
 * Provides the Azure SQL connection. Both constructors end in Initialize, which stores the
 * ConnInfo and then builds a SqlConnection from the string that SqlAzureServer produces for it.
 * Informational messages raised by the server are appended to the base class's messages list. The
 * DataReader overloads create a fresh SqlCommand per call on the shared native connection,
 * applying the configured command timeout.
 */
namespace MetaAdapter.Dbs.SqlServerAzure
{
	using System.Collections.Immutable;
	using System.Data;
	using Meta;
	using Microsoft.Data.SqlClient;

	/// <summary>
	/// A low-level Microsoft SQL Server Azure connection object
	/// </summary>
	public class SqlAzureConn : Conn
	{
		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="info">The ConnInfo instance containing all needed information</param>
		public SqlAzureConn(ConnInfo info) => Initialize(info);

		/// <summary>
		/// Parses an existing connection string back into a ConnInfo, always marking it as SQL
		/// Server authentication whatever the string held.
		/// </summary>
		internal SqlAzureConn(string connString)
		{
			var builder = new SqlConnectionStringBuilder(connString);
			var info = new ConnInfo
			{
				Server = builder.DataSource,
				SqlServerAuthenticationType = SqlServerAuthenticationType.SqlServer,
				Username = builder.UserID,
				Password = builder.Password,
				Database = builder.InitialCatalog
			};
			Initialize(info);
		}

		private void Initialize(ConnInfo info)
		{
			// ConnectionInfo must be set first because BuildConnectionString reads it.
			ConnectionInfo = info;
			NativeConnection = new SqlConnection(BuildConnectionString());
			// The handler is attached once per connection object, so messages from every command
			// run on it are collected.
			NativeConnection.InfoMessage += OnInfoMessage;
		}

		private void OnInfoMessage(object sender, SqlInfoMessageEventArgs e) => messages.Add(e.Message);

		///<summary>
		///Returns the internal connection string of this instance. This descendant builds a SQL Server format string.
		///</summary>
		protected override string BuildConnectionString() => SqlAzureServer.BuildConnectionString(ConnectionInfo.SqlAzureConnInfo, ConnectionInfo.Encrypted, ConnectionTimeoutSeconds);

		/// <summary>
		/// The native SqlConnection instance
		/// </summary>
		public SqlConnection NativeConnection
		{
			// The typed property is a cast over the base DbConnection, so both always refer to the
			// same object.
			get => (SqlConnection)DbConnection;
			set => DbConnection = value;
		}

		/// <summary>
		/// Execute the given SQL string and return the IDataReader instance
		/// </summary>
		/// <param name="sql">The SQL query to execute on the local connection</param>
		/// <remarks>Use the IDataReader methods to step through each row</remarks>
		public override IDataReader DataReader(string sql)
			=> new SqlCommand(sql, NativeConnection) { CommandTimeout = CommandTimeoutSeconds }.ExecuteReader();

		/// <summary>
		/// Execute the given SQL string and return the IDataReader instance
		/// </summary>
		/// <param name="sql">The SQL query to execute on the local connection</param>
		/// <param name="behavior">The command behavior passed to the reader</param>
		/// <remarks>Use the IDataReader methods to step through each row</remarks>
		public IDataReader DataReader(string sql, CommandBehavior behavior)
			=> new SqlCommand(sql, NativeConnection) { CommandTimeout = CommandTimeoutSeconds }.ExecuteReader(behavior);
	}
}
