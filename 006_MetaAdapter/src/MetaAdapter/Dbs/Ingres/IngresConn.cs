/*
 * Wraps an Ingres connection for the shared Conn base: the constructor builds the connection from
 * the stored info, and both DataReader overloads run a command on it with the shared timeout.
 */
namespace MetaAdapter.Dbs.Ingres
{
	using global::Ingres.Client;
	using Meta;
	using System.Data;

	public class IngresConn : Conn
	{
		public IngresConn(ConnInfo info)
		{
			// Must be set first, because BuildConnectionString reads it.
			ConnectionInfo = info;
			NativeConnection = new IngresConnection(BuildConnectionString());
		}
		protected sealed override string BuildConnectionString() => IngresServer.GetConnectionString(ConnectionInfo);
		public new IngresConnection NativeConnection
		{
			get => (IngresConnection)base.DbConnection;
			set => base.DbConnection = value;
		}
		public override IDataReader DataReader(string sql) => new IngresCommand(sql, NativeConnection)
		{ CommandTimeout = CommandTimeoutSeconds }.ExecuteReader();
		public IDataReader DataReader(string sql, CommandBehavior behavior) =>
			new IngresCommand(sql, NativeConnection) { CommandTimeout = CommandTimeoutSeconds }.ExecuteReader(behavior);
	}
}
