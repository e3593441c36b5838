/*
 * Arithmetic that doesn't throw: division by zero gives 0, sums of nullable values treat null as 0.
 */
namespace Util.Helpers;

public static class MathSimple
{
    /// <summary>a / b, or 0 when b is 0 (or either is null).</summary>
    public static double Div(double? a, double? b) => a is null || b is null || b.Value == 0d ? 0d : a.Value / b.Value;

    /// <summary>part of total in percent, or 0 when total is 0.</summary>
    public static double Percentage(double? part, double? total) => Div(part * 100d, total);

    public static long? AddNullable(long? a, long? b) => a is null && b is null ? null : (a ?? 0) + (b ?? 0);

    public static double? AddNullable(double? a, double? b) => a is null && b is null ? null : (a ?? 0) + (b ?? 0);
}
