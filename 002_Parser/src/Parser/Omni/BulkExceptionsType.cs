/*
 * Lists bulk-exception attributes: count, error code and error index; Invalid is the default.
 */
namespace Parser.Omni
{
    public enum BulkExceptionsType
    {
        Invalid,
        Count,
        ErrorCode,
        ErrorIndex
    }
}
