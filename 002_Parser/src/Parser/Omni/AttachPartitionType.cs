/*
 * Lists the attach-partition forms, ForValues or Default; Invalid is the zero value.
 */
namespace Parser.Omni
{
    public enum AttachPartitionType
    {
        Invalid,
        ForValues,
        Default
    }
}
