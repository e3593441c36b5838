/*
 * Actions a MERGE branch can take: update, delete, insert, signal or do nothing.
 */
namespace Parser.Db2;

internal enum MergeActionType
{
    Invalid,
    Update,
    Delete,
    Insert,
    Signal,
    DoNothing
}
