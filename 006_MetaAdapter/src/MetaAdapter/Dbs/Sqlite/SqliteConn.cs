/*
 * Wraps a SQLite connection built from the file path in ConnInfo and runs readers with the shared
 * command timeout.
 */
using Meta;
using Microsoft.Data.Sqlite;
using System.Data;

namespace MetaAdapter.Dbs.Sqlite {
	public class SqliteConn : Conn {
		public SqliteConn(ConnInfo info) {
			ConnectionInfo = info;
			string strCon = BuildConnectionString();

			// With an empty Database no SqliteConnection is created, so DbConnection stays unset
			// until one is assigned.
			if (!string.IsNullOrEmpty(info.Database))
				NativeConnection = new SqliteConnection(strCon);
		}

		protected sealed override string BuildConnectionString() => SqliteServer.GetConnectionString(ConnectionInfo.Database);

		public override void UseDatabase(string dbName) {
			// The record is copied with the new name, and the connection string is rebuilt from
			// it.
			ConnectionInfo = ConnectionInfo with { Database = dbName };
			if (DbConnection == null)
				NativeConnection = new SqliteConnection(BuildConnectionString());
			else
				DbConnection.ConnectionString = BuildConnectionString();
		}

		public SqliteConnection NativeConnection {
			get => (SqliteConnection)DbConnection;
			set => DbConnection = value;
		}

		public override IDataReader DataReader(string sql) => new SqliteCommand(sql, NativeConnection) {
			CommandTimeout = CommandTimeoutSeconds
		}.ExecuteReader();

		/// <summary>
		/// This overload passes a CommandBehavior through to ExecuteReader.
		/// </summary>
		public IDataReader DataReader(string sql, CommandBehavior behavior) => new SqliteCommand(sql, NativeConnection) {
			CommandTimeout = CommandTimeoutSeconds
		}.ExecuteReader(behavior);
	}
}
