/*
 * Models DROP DATABASE over a list of database names with an IF EXISTS flag. Each non-null name is
 * parented on assignment and visited in order; the flag is not a node and is never visited.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class DropDatabase : Statement
{
    public DropDatabase(TextRange textRange) 
        : base(textRange)
    {
    }
    
    /// <summary>
    /// Has no default, so it is null unless initialized.
    /// </summary>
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
    public bool IfExists { get; init; }

    public override string NodeName => "DROP DATABASE";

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
