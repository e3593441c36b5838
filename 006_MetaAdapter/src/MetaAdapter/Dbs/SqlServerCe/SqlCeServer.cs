/*
 * Gives the SQL Server Compact server a lazily created connection and a version label. It also
 * supplies its own date-literal format, which moves years before 1753 up to 1753.
 */
using System.Globalization;
using Meta;
using Meta.Interfaces;

using Meta.Engines;
namespace MetaAdapter.Dbs.SqlServerCe;

public class SqlCeServer : Server
{
    // The constructor SqlCeDatabase calls; the connection is made when first asked for.
    public SqlCeServer(ConnInfo info) : base(new SqlCeEngine()) => _connectionLazy = new Lazy<Conn>(() => new SqlCeConn(info));

    public override Conn Connection => _connectionLazy.Value;

    /// <summary>
    /// A major version of 0 gives an empty label instead of "0".
    /// </summary>
    public override string FriendlyVersion =>
        MajorVersion == 0 ? string.Empty : MajorVersion.ToString();

    protected override string SqlFormatDateTime(object data)
    {
        DateTime dt = Convert.ToDateTime(data);
        DateTimeFormatInfo info = new DateTimeFormatInfo
        {
            DateSeparator = @"-",
            TimeSeparator = @":",
            ShortDatePattern = @"yyyy-MM-dd",
            ShortTimePattern = @"hh:mm:ss"
        };
        // Years below 1753 keep their month, day and time but take the year 1753. A null value
        // becomes year 1 and so turns into 1753-01-01. February 29 of such a year throws, because
        // 1753 has no such day.
        var formattedDate = Convert.ToString(
            dt.Year < 1753 ? new DateTime(1753, dt.Month, dt.Day, dt.Hour, dt.Minute, dt.Second, dt.Millisecond, DateTimeKind.Utc) : dt,
            info);
        return @"'" + formattedDate + @"'";
    }
}
