/*
 * Models LocalDB .mdf files on top of the SQL Server implementation, passing info.Database as the
 * database name. Creator registers the database factory and a LocalDbColumn column factory for
 * EngineType.LocalDb. GetDatabase yields further LocalDB instances.
 */
using MetaAdapter.Dbs.SqlServer;
using Meta;
using Meta.Interfaces;
using Meta.Model;

namespace MetaAdapter.Dbs.LocalDb;

/// <summary>
/// A model of '.mdf' databases on the local disk running within a LocalDB instance.
/// </summary>
public class LocalDbDatabase : SqlDatabase
{
	public LocalDbDatabase(ConnInfo info) : base(info, new LocalDbServer(info), info.Database)
	{
	}

	public static void Creator()
	{
		IDatabase.creators[EngineType.LocalDb] = info => 
			new LocalDbDatabase(info);
			
		TableColumn.Creator[EngineType.LocalDb] = 
			(engine, colName) => new LocalDbColumn(colName, engine);
	}

	public Task<bool> DatabaseExists()
	{
		// The result is true only when the server is local, Database is on a local drive and the
		// file exists. Short-circuiting means File.Exists runs only after both earlier checks
		// pass, and the synchronous result is wrapped as a task.
		bool r = Util.Helper.IsLocalhost(Info.Server) && Util.Helper.IsPathOnLocalDrive(Info.Database) &&
			 File.Exists(Info.Database);

		return r.ToTask();
	}

	public override IDatabaseList GetDatabase(ConnInfo connInfo) => new LocalDbDatabase(connInfo);

	public override string BasicDescription => Path.GetFileNameWithoutExtension(Name.Name);
}
