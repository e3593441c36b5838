/*
 * Models DROP ROLE over single-part role names. Assigning Names parents each non-null identifier
 * to this statement, and AcceptChildren visits them in array order, then the base children; a
 * Names array left null is skipped.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class DropRole : Statement
{
    public DropRole(TextRange textRange) 
        : base(textRange)
    {
    }

    [Child]
    public Identifier[] Names
    {
        get;
        init
        {
            field = value;
            if (value != null)
            {
                foreach (var child in value)
                    child?.SetParentNode(this);
            }
        }
    }

    public override string NodeName => "DROP ROLE";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Names != null)
        {
            foreach (var child in Names)
            {
                if (child != null) visitor.Visit(child);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
