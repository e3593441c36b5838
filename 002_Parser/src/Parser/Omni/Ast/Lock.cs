/*
 * Statement node that carries a list of LockItem nodes. Setting Items links every non-null item to
 * this statement, and AcceptChildren visits them in array order, skipping null entries.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class Lock(TextRange textRange) : Statement(textRange)
{
    [Child] public LockItem[] Items
    {
        get;
        init
        {
            field = value;
            if (value != null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    public override string NodeName => NodeNameProvider.GetString(-322540061);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Items != null)
            foreach (var c in Items)
                if (c != null) visitor.Visit(c);
        base.AcceptChildren(ref visitor);
    }
}
