/*
 * Node for a window frame: a WindowFrameType plus optional FrameStart and FrameEnd children,
 * attached to this node as parent when set. Traversal visits the start before the end and ignores
 * the type, which is a plain value.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class WindowFrame(TextRange textRange) : AstNode(textRange)
{
    public WindowFrameType Type { get;set; }
    [Child] public FrameStart FrameStart { get=>field; init{field = value; value?.SetParentNode(this);} }
    [Child] public FrameEnd FrameEnd { get=>field; init{field = value; value?.SetParentNode(this);} }

    public override string NodeName { get; } = nameof(WindowFrame).ToUpper();
    

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (FrameStart is not null)
            visitor.Visit(FrameStart);

        if (FrameEnd is not null)
            visitor.Visit(FrameEnd);

        base.AcceptChildren(ref visitor);
    }
}
