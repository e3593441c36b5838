/*
 * Lists the lock modes for table locking; Unknown is zero and so is the default value.
 */
namespace Parser.Omni;

public enum TableLockType
{
    Unknown = 0,
    Read = 1,
    ReadLocal = 2,
    LowPriorityWrite = 3,
    Write = 4
}
