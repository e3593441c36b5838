/*
 * Lock kinds a statement can request: exclusive, share or update.
 */
namespace Parser.Db2;

internal enum LocksType
{
    Invalid,
    Exclusive,
    Share,
    Update
}
