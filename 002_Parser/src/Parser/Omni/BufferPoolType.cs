/*
 * Lists buffer pool choices; Invalid (0) is distinct from the Default member (1).
 */
namespace Parser.Omni
{
    public enum BufferPoolType
    {
        Invalid,
        Default,
        Keep,
        Recycle
    }
}
