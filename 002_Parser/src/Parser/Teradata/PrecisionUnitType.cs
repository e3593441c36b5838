/*
 * Unit of a precision value; Invalid (0) is the default.
 */
namespace Parser.Teradata
{
    /// <summary>Precision unit: G, K, M.</summary>
    internal enum PrecisionUnitType
    {
        Invalid,
        G,
        K,
        M
    }
}
