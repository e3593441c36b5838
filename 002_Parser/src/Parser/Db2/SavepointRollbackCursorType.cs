/*
 * Whether a savepoint rollback keeps cursors or locks, where None is zero.
 */
namespace Parser.Db2;

internal enum SavepointRollbackCursorType
{
    None,
    RetainCursors,
    RetainLocks
}
