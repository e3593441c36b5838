/*
 * Helpers that skip awaiting when an async delegate, Task or ValueTask is null, plus a TimeOnly
 * formatter producing SQL-style time strings with a chosen number of fraction digits. Each
 * HandleNull overload checks for null before invoking or awaiting, so callers can pass optional
 * callbacks without guarding them.
 */
using System.Diagnostics;
using System.Globalization;
using System.Runtime.CompilerServices;

namespace Util.Extensions;

/// <summary>
/// 任务助手
/// </summary>
[DebuggerStepThrough]
public static class TaskHelper {

    /// <summary>
    /// 如果异步方法为空，则跳过执行
    /// </summary>
    /// <param name="task">异步方法</param>
    public static async ValueTask HandleNull( this Func<Task> task ) {
        // A null delegate completes at once without invoking anything.
        if( task != null )
            await task();
    }

    /// <summary>
    /// 如果异步方法为空，则跳过执行
    /// </summary>
    /// <param name="task">异步方法</param>
    /// <param name="arg">回调参数</param>
    public static async ValueTask HandleNull<T>( Func<T, Task> task, T arg ) {
        if( task != null )
            await task( arg );
    }

    /// <summary>
    /// 如果异步方法为空，则跳过执行
    /// </summary>
    /// <param name="task">异步方法</param>
    public static async ValueTask HandleNull(this Task task) {
        if( task != null )
            await task;
    }

    /// <summary>
    /// 如果异步方法为空，则跳过执行
    /// </summary>
    /// <param name="task">异步方法</param>
    public static async ValueTask HandleNull(ValueTask? task) {
        // A null ValueTask is replaced by a completed one, so the await always succeeds.
        await (task ?? ValueTask.CompletedTask);
    }
}

public static class TimeOnlyExtensions {
    /// <summary>
    /// The index equals the number of fraction digits, from 0 to 7, and the formatter reads its
    /// pattern by that index.
    /// </summary>
    static readonly string[] OptionsTimeNoDate = new []{
        "HH:mm:ss",
        "HH:mm:ss.f",
        "HH:mm:ss.ff",
        "HH:mm:ss.fff",
        "HH:mm:ss.ffff",
        "HH:mm:ss.fffff",
        "HH:mm:ss.ffffff",
        "HH:mm:ss.fffffff"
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
    public static string ToSqlTime( this TimeOnly item, int msPrecision = 7 ) {
        // Precision of 0 or below gives whole seconds; precision above 7 indexes past the table
        // and throws.
        if( msPrecision <= 0 )
            return item.ToString( "HH:mm:ss" ,CultureInfo.InvariantCulture);
        // Example: 13:05:09.25 with precision 3 uses HH:mm:ss.fff and gives 13:05:09.250.
        return item.ToString( OptionsTimeNoDate[msPrecision] ,CultureInfo.InvariantCulture).TrimEnd( '.' );
    }
}
