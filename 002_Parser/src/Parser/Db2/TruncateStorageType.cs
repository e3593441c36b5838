/*
 * Lists the storage choices for a truncate; None is the zero default.
 */
namespace Parser.Db2
{
    internal enum TruncateStorageType
    {
        None,
        DropStorage,
        ReuseStorage,
    }
}
