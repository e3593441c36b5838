/*
 * Formats DateTime and DateTimeOffset values as SQL-style date, time, date-time and date-time with
 * offset literals in the invariant culture; ObjectExtensions' ToSql methods hand these types here.
 * Format patterns come from a table indexed by fraction-digit count; the F specifiers drop trailing
 * zeros, and the decimal point goes with them when the fraction is zero.
 */
using System.Diagnostics;
using System.Globalization;
using System.Runtime.CompilerServices;

namespace Util.Extensions;

[DebuggerStepThrough]
public static class DateTimeExtensions {
    /// <summary>
    /// The index equals the number of fraction digits, from 0 to 7.
    /// </summary>
    internal static readonly string[] OptionsTime = new[]{
        "HH:mm:ss",
        "HH:mm:ss.F",
        "HH:mm:ss.FF",
        "HH:mm:ss.FFF",
        "HH:mm:ss.FFFF",
        "HH:mm:ss.FFFFF",
        "HH:mm:ss.FFFFFF",
        "HH:mm:ss.FFFFFFF"
    };

    internal const string SqlDateFormat = "yyyy-MM-dd";

    /// <summary>
    /// Time of day as <c>HH:mm:ss[.fffffff]</c>; precision 0 or below gives whole seconds.
    /// </summary>
    [MethodImpl( MethodImplOptions.AggressiveInlining )]
    public static string ToSqlTime( this DateTime item, int msPrecision = 7 )
        => item.ToString( OptionsTime[Math.Max( 0, msPrecision )], CultureInfo.InvariantCulture ).TrimEnd( '.' );

    /// <summary>
    /// Date as <c>yyyy-MM-dd</c>.
    /// </summary>
    [MethodImpl( MethodImplOptions.AggressiveInlining )]
    public static string ToSqlDate( this DateTime item )
        => item.ToString( SqlDateFormat, CultureInfo.InvariantCulture );

    /// <summary>
    /// Date and time as <c>yyyy-MM-dd HH:mm:ss[.fffffff]</c>. A date before yearMin becomes the
    /// first moment of yearMin, one after yearMax the last moment of yearMax.
    /// </summary>
    public static string ToSqlDateTime( this DateTime item, int msPrecision = 7, int yearMin = 1, int yearMax = 9999 ) {
        if( item.Year < yearMin )
            item = new DateTime( yearMin, 1, 1, 0, 0, 0, item.Kind );
        else if( item.Year > yearMax )
            item = new DateTime( yearMax, 12, 31, 23, 59, 59, item.Kind ).AddTicks( TimeSpan.TicksPerSecond - 1 );
        return item.ToSqlDate() + " " + item.ToSqlTime( msPrecision );
    }

    /// <summary>
    /// Rounds half up to whole seconds, as TimeSpanExtensions.RoundMilliseconds does: 10:00:01.500
    /// becomes 10:00:02 and 10:00:01.499 becomes 10:00:01; the kind is kept.
    /// </summary>
    public static DateTime RoundMilliseconds( this DateTime item ) {
        var seconds = new DateTime( item.Ticks - item.Ticks % TimeSpan.TicksPerSecond, item.Kind );
        return item.Millisecond >= 500 ? seconds.AddSeconds( 1 ) : seconds;
    }
}

[DebuggerStepThrough]
public static class DateTimeOffsetExtensions {
    /// <summary>
    /// Time of day of the local (offset) time as <c>HH:mm:ss[.fffffff]</c>.
    /// </summary>
    public static string ToSqlTime( this DateTimeOffset item, int msPrecision = 7 )
        => item.DateTime.ToSqlTime( msPrecision );

    /// <summary>
    /// Date of the local (offset) time as <c>yyyy-MM-dd</c>.
    /// </summary>
    public static string ToSqlDate( this DateTimeOffset item )
        => item.DateTime.ToSqlDate();

    /// <summary>
    /// Local (offset) date and time as <c>yyyy-MM-dd HH:mm:ss[.fffffff]</c>, without the offset.
    /// </summary>
    public static string ToSqlDateTime( this DateTimeOffset item, int msPrecision = 7 )
        => item.DateTime.ToSqlDateTime( msPrecision );

    /// <summary>
    /// Date, time and offset as <c>yyyy-MM-dd HH:mm:ss[.fffffff] zzz</c>, e.g. "2024-01-15 10:30:45.123 +01:00".
    /// </summary>
    public static string ToSqlDateTimeTz( this DateTimeOffset item, int msPrecision = 7 )
        => item.ToSqlDateTime( msPrecision ) + " " + item.ToString( "zzz", CultureInfo.InvariantCulture );
}
