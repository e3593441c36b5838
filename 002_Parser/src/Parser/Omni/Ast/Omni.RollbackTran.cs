/*
 * Statement node for ROLLBACK. It holds an optional transaction name and an optional savepoint
 * name. Both are parented on assignment and visited transaction first, then savepoint. Either or
 * both may be null, and then only the base call runs.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

/// <summary>
/// <c>ROLLBACK [TRAN [WORK] [transaction_name] | WORK] [AND [NO] CHAIN] [TO [SAVEPOINT] savepoint]</c>
/// </summary>
public sealed class RollbackTran(TextRange textRange) : Statement(textRange)
{
    [Child]
    public Identifier? Transaction
    {
        get;
        init { field = value; value?.SetParentNode(this); }
    }

    [Child]
    public Identifier? Savepoint
    {
        get;
        init { field = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(RollbackTran);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Transaction != null) visitor.Visit(Transaction);
        if (Savepoint != null) visitor.Visit(Savepoint);

        base.AcceptChildren(ref visitor);
    }
}
