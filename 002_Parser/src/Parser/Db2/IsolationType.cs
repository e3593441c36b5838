/*
 * Isolation levels: cursor stability, read stability, repeatable read or uncommitted read.
 */
namespace Parser.Db2;

internal enum IsolationType
{
    Invalid,
    CursorStability,
    ReadStability,
    RepeatableRead,
    UncommittedRead
}
