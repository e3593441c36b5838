/*
 * ALL or SOME quantifier on a comparison; Invalid (0) is the default.
 */
namespace Parser.Teradata
{
    /// <summary>Quantified comparison: ALL or SOME (ANY).</summary>
    internal enum QuantifiedComparisonType
    {
        Invalid,
        All,
        Some
    }
}
