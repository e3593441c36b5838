/*
 * Access mode for a difference table; Write is implicitly 1.
 */
namespace ReplicationEngine.Diff
{
    public enum DiffTableMode
    {
        Read = 0,
        Write
    }
}
