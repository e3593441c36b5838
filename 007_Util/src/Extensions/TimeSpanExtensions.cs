/*
 * Formats TimeSpan values as SQL-style time strings, as date-time strings anchored at 1970-01-01,
 * and as short English duration text. Format patterns come from a table indexed by fraction-digit
 * count. Unit words come from two tables ordered smallest unit first, singular before plural, so
 * code picks a unit by index and adds one for the plural.
 */
using System.Diagnostics;
using System.Globalization;
using System.Runtime.CompilerServices;

namespace Util.Extensions;

/// <summary>
/// 时间跨度类拓展
/// </summary>
[DebuggerStepThrough]
public static class TimeSpanExtensions {
    /// <summary>
    /// 常规时间，不带日期格式
    /// </summary>
    private static readonly string[] OptionsTimeNoDate = new[]{
        "hh\\:mm\\:ss",
        "hh\\:mm\\:ss\\.f",
        "hh\\:mm\\:ss\\.ff",
        "hh\\:mm\\:ss\\.fff",
        "hh\\:mm\\:ss\\.ffff",
        "hh\\:mm\\:ss\\.fffff",
        "hh\\:mm\\:ss\\.ffffff",
        "hh\\:mm\\:ss\\.fffffff"
    };
    /// <summary>
    /// 常规时间，带日期格式
    /// </summary>
    private static readonly DateTime SqlDate = new (1970, 1, 1);

    /// <summary>
    /// Pairs run singular then plural, from millisecond at 0 to days at 9; Humanize indexes either
    /// this table or the short one, so both must keep the same order and length.
    /// </summary>
    private static readonly string[] MillisecondsOptionsEn = new[]{
        "millisecond",
        "milliseconds",
        "second",
        "seconds",
        "minute",
        "minutes",
        "hour",
        "hours",
        "day",
        "days"
    };
    /// <summary>
    /// 单位：毫秒，秒，分钟，时，天
    /// </summary>
    private static readonly string[] TimePartOptionsEn = new[]{
        "ms",
        "ms",
        "sec",
        "sec",
        "min",
        "min",
        "hour",
        "hour",
        "day",
        "days"
    };
  
    /// <summary>
    /// Convert to the specified format time, to prevent the accuracy of sql, delete the last point, if the accuracy is lower,
    /// the default seventh decimal point
    /// <para>Note: don't use this method to convert time with microsecond, microsecond is .8 decimal point, so it can't
    /// handle microsecond. Instead of converting microsecond, use ToString method directly;</para>
    /// </summary>
    /// <param name="item">时间值</param>
    /// <param name="msPrecision">时间的毫秒精度,f,ff,fff,ffff,fffff,ffffff,fffffff;默认大于0</param>
    [MethodImpl( MethodImplOptions.AggressiveInlining )]
    public static string ToSqlTime( this TimeSpan item, int msPrecision = 7 ) {
        // Precision of 0 or below gives whole seconds, and above 7 throws. The hh pattern shows
        // only the hours component, so 1.02:03:04 prints as 02:03:04.
        if( msPrecision <= 0 )
            return item.ToString( OptionsTimeNoDate[0] ,CultureInfo.InvariantCulture);
        // Example: 00:00:01.25 with precision 3 gives 00:00:01.250.
        return item.ToString( OptionsTimeNoDate[msPrecision] ,CultureInfo.InvariantCulture).TrimEnd( '.' );
    }

    /// <summary>
    /// Convert to the specified format time, to prevent the accuracy of sql, delete the trailing point, if the accuracy is lower,
    /// the default seventh decimal point,
    /// date is fixed 1970/01/01
    /// <para>Note: don't use this method to convert time with microsecond, microsecond is .8 decimal point, so it can't
    /// handle microsecond. Instead of converting microsecond, use ToString method directly;</para>
    /// </summary>
    /// <param name="item">时间值</param>
    /// <param name="msPrecision">时间的毫秒精度,f,ff,fff,ffff,fffff,ffffff,fffffff;默认大于0</param>
    [MethodImpl( MethodImplOptions.AggressiveInlining )]
    public static string ToSqlDate( this TimeSpan item, int msPrecision = 7 ) {
        return SqlDate.ToSqlDateTime( msPrecision );
    }

    /// <summary>
    /// Convert to the specified format time, to prevent the accuracy of sql, delete the trailing point, if the accuracy is lower,
    /// the default seventh decimal point
    /// date is fixed 1970/01/01 + TimeSpan
    /// <para>Note: don't use this method to convert time with microsecond, microsecond is .8 decimal point, so it can't
    /// handle microsecond. Instead of converting microsecond, use ToString method directly;</para>
    /// </summary>
    /// <param name="item">时间值</param>
    /// <param name="msPrecision">时间的毫秒精度,f,ff,fff,ffff,fffff,ffffff,fffffff;默认大于0</param>
    [MethodImpl( MethodImplOptions.AggressiveInlining )]
    public static string ToSqlDateTime( this TimeSpan item, int msPrecision = 7 ) {
        // The span is added to 1970-01-01 first, e.g. 1:30:00 becomes 1970-01-01 01:30:00, then
        // the DateTime ToSqlDateTime extension formats it with the same precision.
        return (SqlDate+item).ToSqlDateTime( msPrecision );
    }

    /// <summary>
    /// 将时间间隔，以人性化的展示，只出一个单位，比如：3 day
    /// <para>英文：5 min</para>
    /// </summary>
    /// <param name="item">时间间隔</param>

    public static string HumanizeSingle( this TimeSpan? item)
    {
        // A null span gives ErrorCode.Unknown; otherwise the non-nullable overload does the work.
        return item?.HumanizeSingle() ?? ErrorCode.Unknown;
    }

    /// <summary>
    /// 将时间间隔，以人性化的展示，只出一个单位，比如：3 day
    /// <para>英文：5 min</para>
    /// </summary>
    /// <param name="item">时间间隔</param>

    public static string HumanizeSingle(this TimeSpan item)
    {
        // Value and unit are joined by a space, e.g. 90 seconds gives "1.5 min".
        var result = item.HumanizeSingleSplit();
        return $"{result.firstPart} {result.suffix}";
    }

    /// <summary>
    /// 将时间间隔，以人性化的展示，只出一个单位，比如：3 day
    /// </summary>
    /// <param name="item">时间间隔</param>
    public static (string firstPart, string suffix) HumanizeSingleSplit( this TimeSpan? item )
    {
        // A null span yields ErrorCode.Unknown with a null suffix.
        return item?.HumanizeSingleSplit() ?? ( ErrorCode.Unknown,null);
    }
    /// <summary>
    /// 将时间间隔，以人性化的展示，只出一个单位，比如：3 day
    /// </summary>
    /// <param name="item">时间间隔</param>
    public static (string firstPart,string suffix) HumanizeSingleSplit(this TimeSpan item)
    {
        var itemMilliseconds = item.TotalMilliseconds;
        // Thresholds on total milliseconds are tested in order and the first match picks the unit.
        // Example: 90,000 ms is not below 60,000 but is below 3,600,000, so TotalMinutes 1.5 pairs
        // with "min". Below one second the value is truncated, not rounded. Numbers use the
        // current culture's decimal separator.
        switch (itemMilliseconds)
        {
            case < 1000:
                return ($"{(int)itemMilliseconds}", TimePartOptionsEn[0]);
            case < 60_000: //1s-60s
                return ($"{Math.Round(item.TotalSeconds, 1)}", TimePartOptionsEn[2]);
            case < 3_600_000://1min-60min
                return ($"{Math.Round(item.TotalMinutes, 1)}", TimePartOptionsEn[4]);
            case < 86_400_000://1h-24h
                return ($"{Math.Round(item.TotalHours, 1)}", TimePartOptionsEn[6]);
            default:
                return ($"{Math.Round(item.TotalDays, 1)}", TimePartOptionsEn[8]);
        }
    }
    /// <summary>
    /// 自然时间的表达
    /// </summary>
    /// <param name="item">时间间隔</param>
    /// <param name="longUnits">是否长表达</param>
    public static string Humanize(this TimeSpan item,bool longUnits = true)
    {
        // Negative spans return ErrorCode.Unknown before any index arithmetic.
        if (item.Ticks < 0)
        {
            return ErrorCode.Unknown;
        }
        string[] units;

        int secondUnitIndex;
        int firstUnitIndex;
        int firstUnitTimes;//Number of units
        int nextUnitTimes;//The number of other units
        units=longUnits? MillisecondsOptionsEn: TimePartOptionsEn;
        switch (item.Ticks)
        {
            // Cases run from the largest unit down; the first count is that unit's component and
            // the second is the next smaller component, e.g. 1 day 3 hours gives 1 and 3.
            case >= TimeSpan.TicksPerDay://days/L8
               
                firstUnitTimes = item.Days;
                nextUnitTimes = item.Hours;
                firstUnitIndex = 8; // day
                break;
            case >= TimeSpan.TicksPerHour://hour/L6
                
                firstUnitTimes = item.Hours;
                nextUnitTimes = item.Minutes;
                firstUnitIndex = 6; // hour
                break;
            case >= TimeSpan.TicksPerMinute://分钟/L4
                
                firstUnitTimes = item.Minutes;
                nextUnitTimes = item.Seconds;
                firstUnitIndex = 4;//分钟
                break;
            case >= TimeSpan.TicksPerSecond://second/L2
                
                firstUnitTimes = item.Seconds;
                nextUnitTimes = 0;//Not considering milliseconds
                firstUnitIndex = 2;//s
                break;
            default:
                
                firstUnitTimes = item.Milliseconds;
                nextUnitTimes = 0;
                firstUnitIndex = 0;//ms
                break;
        }
        // The smaller unit's plural sits at first-1 and its singular at first-2, and a first count
        // above one moves to its own plural. Example: 2 hours 1 minute maps 6 to 7 "hours" and the
        // second unit to 4 "minute". For milliseconds the second index is -2, but it is never read
        // because nextUnitTimes is 0.
        secondUnitIndex = nextUnitTimes > 1 ? firstUnitIndex-1 : firstUnitIndex-2;
        firstUnitIndex = firstUnitTimes > 1 ? firstUnitIndex+1 : firstUnitIndex;
        // A zero second count drops the second part; a zero span gives "0 millisecond", since 0 is
        // not above one.
        return nextUnitTimes > 0
            ? $"{firstUnitTimes} {units[firstUnitIndex]} {nextUnitTimes} {units[secondUnitIndex]}"
            : $"{firstUnitTimes} {units[firstUnitIndex]}";
    }

    /// <summary>
    /// 毫秒值以500为基线进行四舍五入；
    /// <para>比如：1s888ms会变成2s；5s444ms会变成5s</para>
    /// </summary>
    /// <param name="item">时间值</param>
    [MethodImpl( MethodImplOptions.AggressiveInlining )]
    public static TimeSpan RoundMilliseconds( this TimeSpan item ) {
        // Rounds half up on the millisecond component: 1s888ms becomes 2s and 5s444ms becomes 5s.
        // The constructor folds 60 seconds into a minute, so 59.6s becomes 00:01:00.
        if (item.Milliseconds >= 500) {
            return new TimeSpan( item.Days,item.Hours,item.Minutes,item.Seconds+1);
        }
        return new TimeSpan(item.Days, item.Hours, item.Minutes, item.Seconds);
    }
}
