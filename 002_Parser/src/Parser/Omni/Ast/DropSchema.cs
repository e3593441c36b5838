/*
 * Models DROP SCHEMA over schema identifiers with IF EXISTS and CASCADE flags. Names are parented
 * on assignment and visited in array order before the base children; both flags are plain values
 * outside the tree.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class DropSchema : Statement
{
    public DropSchema(TextRange textRange)
        : base(textRange)
    {
    }

    public bool IfExists { get; init; }

    public bool Cascade { get; init; }

    /// <summary>
    /// Has no default, so Names stays null when not initialized.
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

    public override string NodeName => "DROP SCHEMA";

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
