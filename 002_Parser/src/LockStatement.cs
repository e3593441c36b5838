/*
 * A DB2 lock-table statement node carrying the table name, an optional integer target, a lock mode
 * and a no-wait flag, and converting itself to an Omni lock.
 */
using Parser.Base;
using Parser.Db2;

internal sealed class LockStatement(TextRange range) : Parser.Db2.Ast.Statement(range)
{
    private LockTableMode _mode;
    private bool _noWait;
    /// <summary>
    /// Declared non-null but starts unset, so Table must be assigned before ToOmniLock is called.
    /// </summary>
    private QualifiedName2 _table = null!;
    private IntegerLiteralNode2? _lockTarget;

    /// <summary>
    /// Builds a lock with exactly one item spanning this statement's text range, carrying only the
    /// table and the mode. Exclusive maps to Exclusive and every other mode falls back to Share, so
    /// any non-exclusive LockTableMode value becomes a shared lock.
    /// </summary>
    internal Parser.Omni.Ast.Lock ToOmniLock()
    {
        return new Parser.Omni.Ast.Lock(TextRange)
        {
            Items =
            [
                new Parser.Omni.Ast.LockItem(TextRange)
                {
                    Table = Table.ToOmniFullName(),
                    LockType = GetLockMode() == LockTableMode.Exclusive ? Parser.Omni.TableLockType.Write : Parser.Omni.TableLockType.Read
                }
            ]
        };
    }

    internal LockTableMode GetLockMode()
    {
        return _mode;
    }

    internal void SetLockMode(LockTableMode mode)
    {
        _mode = mode;
    }

    internal bool IsNoWait()
    {
        return _noWait;
    }

    internal void SetNoWait(bool noWait)
    {
        _noWait = noWait;
    }

    [Parser.Base.Child]
    internal QualifiedName2 Table
    {
        get { return _table; }
        set
        {
            _table = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal IntegerLiteralNode2? LockTarget
    {
        get { return _lockTarget; }
        set
        {
            _lockTarget = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Unlike most nodes here, the name is the literal class name rather than a resolved string.
    /// </summary>
    public override string NodeName => nameof(LockStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Table != null)
            visitor.Visit(Table);

        if (LockTarget != null)
            visitor.Visit(LockTarget);

        base.AcceptChildren(ref visitor);
    }

}
