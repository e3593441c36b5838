/*
 * Models DROP PROCEDURE over qualified procedure names with an IF EXISTS flag. Names are parented
 * when assigned and visited in array order before the base children, with null arrays and null
 * entries skipped.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class DropProcedure : Statement
{
    public DropProcedure(TextRange textRange) 
        : base(textRange)
    {
    }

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

    /// <summary>
    /// A plain option flag that visitors never reach.
    /// </summary>
    public bool IfExists { get; init; }

    public override string NodeName => "DROP PROCEDURE";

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
