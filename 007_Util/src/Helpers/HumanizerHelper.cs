/*
 * Short human forms of durations for reports.
 */
using Util.Extensions;

namespace Util.Helpers;

public static class HumanizerHelper
{
    /// <summary>True for a duration worth showing (not null, above zero).</summary>
    public static bool HasValue(TimeSpan? value) => value is { } v && v > TimeSpan.Zero;

    /// <summary>The duration in its largest unit ("3 minutes"); empty for none.</summary>
    public static string HumanizeSimple(TimeSpan? value) => HasValue(value) ? value.HumanizeSingle() : string.Empty;
}
