/*
 * Models DROP LOGIN over a list of login names. Each non-null name is parented when Names is
 * assigned and visited in array order before the base children; a Names array that was never set
 * stays null and is skipped.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class DropLogin : Statement
{
    public DropLogin(TextRange textRange) 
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

    public override string NodeName => "DROP LOGIN";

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
