/*
 * Records which approximate percentile function was parsed; Invalid is the zero default.
 */
namespace Parser.Omni
{
    public enum ApproxPercentileFunctionType
    {
        Invalid,
        ApproxPercentileCont,
        ApproxPercentileDisc
    }
}
