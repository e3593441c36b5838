/*
 * One lock target: a FullName child linked to this item, plus a TableLockType value that the
 * visitor never sees because only Table is passed to it.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class LockItem(TextRange textRange) : AstNode(textRange)
{
    [Child] public FullName Table
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public TableLockType LockType { get; init; }

    public override string NodeName => NodeNameProvider.GetString(-322540266);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Table != null)
            visitor.Visit(Table);
        base.AcceptChildren(ref visitor);
    }
}
