/*
 * Kind of row difference; Deleted is zero, so it is the default.
 */
namespace ReplicationEngine.Diff
{
    public enum DiffMode
    {
        Deleted = 0,
        Added = 1,
        Changed = 2,
        // A reader over whole rows, which reads the other values.
        FULL = 3
    }
}
