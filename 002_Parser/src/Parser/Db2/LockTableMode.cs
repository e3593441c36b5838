/*
 * Lock mode of a LOCK TABLE statement, which is share or exclusive.
 */
namespace Parser.Db2;

internal enum LockTableMode
{
    Invalid,
    Share,
    Exclusive
}
