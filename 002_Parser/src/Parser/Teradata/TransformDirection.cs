/*
 * TO or FROM direction of a transform; Invalid (0) is the default.
 */
namespace Parser.Teradata
{
    /// <summary>Transform direction: TO or FROM.</summary>
    internal enum TransformDirection
    {
        Invalid,
        To,
        From
    }
}
