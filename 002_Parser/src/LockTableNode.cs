/*
 * Holds the lock mode of a DB2 lock-table clause as a plain value, and has no child nodes to
 * visit.
 */
using Parser.Base;
using Parser.Db2;

internal sealed class LockTableNode : AstNode
{
    private LocksType LockType;

    public LockTableNode(TextRange location) : base(location) {}

    internal LocksType GetLockType() => LockType;
    internal void SetLockType(LocksType val) => LockType = val;

    public override string NodeName => StringResolver.GetString(-322516629);
}
