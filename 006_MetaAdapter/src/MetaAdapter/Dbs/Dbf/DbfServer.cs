/*
 * Serves dBase files through a DbfConn and names the server after the file name in the connection
 * caption. Date and date-time SQL literals are formatted with fixed resolved patterns and wrapped
 * in the same resolved delimiter on both sides.
 */
using Meta;
using Meta.Engines;
namespace MetaAdapter.Dbs.Dbf;

public class DbfServer : Server
{
	public DbfServer(ConnInfo info) : base(new DbfEngine()) => 
		Connection = new DbfConn(info);

	public override string Name => Path.GetFileName(Connection.ConnectionInfo.Caption);

	/// <summary>
	/// Values that are not IFormattable fall back to ToString, and null data yields only the two
	/// delimiters.
	/// </summary>
	protected override string SqlFormatDateTime(object data) => StringResolver.GetString(1332267447) + (data is IFormattable value ? value.ToString(StringResolver.GetString(1332268623), null) : data?.ToString()) + StringResolver.GetString(1332267447);

	protected override string SqlFormatDate(object data) => StringResolver.GetString(1332267447) + (data is IFormattable value ? value.ToString(StringResolver.GetString(1332268625), null) : data?.ToString()) + StringResolver.GetString(1332267447);
}
