/*
 * Models DROP DOMAIN with a list of qualified names and three option flags. Names are parented
 * when assigned and visited in array order before the base children; the flags are plain values
 * kept outside traversal.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class DropDomain : Statement
{
    public DropDomain(TextRange textRange)
        : base(textRange)
    {
    }
    
    public bool IfExists { get; init; }
    
    public bool Cascade { get; init; }
    
    public bool Restrict { get; init; }

    /// <summary>
    /// Null unless initialized; null entries are skipped both when parenting and when visiting.
    /// </summary>
    [Child]
    public FullName[] Names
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

    public override string NodeName => "DROP DOMAIN";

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
