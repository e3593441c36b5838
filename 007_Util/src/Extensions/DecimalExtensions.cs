/*
 * Drops the trailing zeros that a decimal carries in its scale, so 8876543.4520000m (as SQL Server
 * returns it) and 8876543.452m (as MySQL returns it) become the same value and text.
 */
using System.Runtime.CompilerServices;

namespace Util.Extensions;

public static class DecimalExtensions
{
    /// <summary>
    /// The same value with the smallest scale that holds it: 1.500m gives 1.5m, 2.000m gives 2m.
    /// </summary>
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    public static decimal Normalize(this decimal value)
        => value / 1.0000000000000000000000000000m;
}
