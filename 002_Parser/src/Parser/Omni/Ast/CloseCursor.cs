/*
 * Represents a close-cursor statement naming the cursor and whether it is global. Both can be
 * changed after construction, and each new cursor name is linked back to this node.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

public sealed class CloseCursor(TextRange textRange) : Statement(textRange)
{
    [Child]
    public Identifier CursorName { get; set {field = value; value?.SetParentNode(this); } }

    public bool Global { get; set; }

    public override string NodeName => "CloseCursor";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (CursorName is not null)
            visitor.Visit(CursorName);

        base.AcceptChildren(ref visitor);
    }
}
