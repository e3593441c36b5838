/*
 * Formats a date as year-month-day in the invariant culture, where "yyy" pads the year to at least
 * three digits.
 */
using System.Runtime.CompilerServices;

using System.Globalization;

namespace Util.Extensions;

public static class DateOnlyExtensions
{
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    public static string ToSqlDate(this DateOnly item)
    {
        return item.ToString("yyy-MM-dd", CultureInfo.InvariantCulture);
    }
}
