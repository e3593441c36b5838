/*
 * Ingres server backed by IngresConn and named after its database. It also builds connection
 * strings for the Ingres client from ConnInfo.
 */
using Ingres.Client;

using Meta;
using Meta.Engines;
namespace MetaAdapter.Dbs.Ingres;

/// <summary>
/// Implementation of the <see cref="Server"/>.
/// </summary>
public class IngresServer : Server
{
	public IngresServer(ConnInfo info) : base(new IngresEngine()) => Connection = new IngresConn(info);

	/// <summary>
	/// Builds an Ingres connection string from the connection info.
	/// </summary>
	/// <param name="info">Connection settings.</param>
	/// <returns>Connection string consumable by the Ingres client.</returns>
	public static string GetConnectionString(ConnInfo info)
	{
		// The connect timeout is fixed at 30 seconds, BlankDate is set to null, and encryption
		// follows info.Encrypted. The port is passed as text.
		var builder = new IngresConnectionStringBuilder
		{
			UserID = info.Username,
			Password = info.Password,
			Database = info.Database,
			Server = info.Server,
			Port = info.Port.ToString(),
			BlankDate = null,
			ConnectTimeout = 30,
			Encrypt = info.Encrypted
		};

		// CharacterEncoding is set only when Charset has content; otherwise it is left untouched
		// on the builder.
		if (info.Charset.HasContent())
		{
			builder.CharacterEncoding = info.Charset;
		}

		return builder.ConnectionString;
	}

	/// <summary>
	/// A name representation of the source connected to
	/// </summary>
	public override string Name => Connection.ConnectionInfo.Database;
}
