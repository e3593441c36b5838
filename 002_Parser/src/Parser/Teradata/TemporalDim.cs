/*
 * Temporal dimension of a table or query; Invalid (0) is the default.
 */
namespace Parser.Teradata
{
    /// <summary>Temporal dimension: TRANSACTIONTIME or VALIDTIME.</summary>
    internal enum TemporalDim
    {
        Invalid,
        Transactiontime,
        Validtime
    }
}
