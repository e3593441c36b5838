/*
 * Represents an atomic BEGIN block holding a list of statements. Each non-null statement is
 * parented to this node when the list is assigned. The visitor receives them in list order,
 * skipping null entries, followed by the base class's children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class BeginAtomic : Statement
{
    public BeginAtomic(
        TextRange textRange) : base(textRange)
    {
    }

    [Child] public Statement[] Statements
    {
        get;
        set
        {
            field = value;
            if (value != null)
            {
                foreach (var i in value)
                {
                    i?.SetParentNode(this);
                }
            }
        }
    }

    public override string NodeName => nameof(BeginAtomic);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Statements != null)
        {
            foreach (var c in Statements)
            {
                if (c != null)
                {
                    visitor.Visit(c);
                }
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
