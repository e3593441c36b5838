/*
 * Dates as SQL literals text (invariant culture), as the SQL builders of the parts write them.
 */
using System.Globalization;

namespace Util.Extensions;

public static class SqlDate
{
    /// <summary>yyyy-MM-dd HH:mm:ss.fffffff</summary>
    public static string ToSqlDate(this DateTime value) => value.ToString("yyyy-MM-dd HH:mm:ss.fffffff", CultureInfo.InvariantCulture);

    public static string? ToSqlDate(this DateTime? value) => value?.ToSqlDate();

    /// <summary>yyyy-MM-ddTHH:mm:ss.fff</summary>
    public static string ToSqlDateTime(this DateTime value) => value.ToString("yyyy-MM-ddTHH:mm:ss.fff", CultureInfo.InvariantCulture);
}
