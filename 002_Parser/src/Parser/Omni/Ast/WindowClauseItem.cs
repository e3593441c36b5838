/*
 * Node naming one window: a window-name identifier and an OverClause holding its definition. Each
 * is attached to this node as parent on init and visited name first, then definition, then the
 * base node's children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class WindowClauseItem(TextRange textRange) : AstNode(textRange)
{
    [Child] public Identifier WindowName { get=>field; init{field = value; value?.SetParentNode(this);} }
    [Child] public OverClause Definition { get=>field; init{field = value; value?.SetParentNode(this);} }
    public override string NodeName { get; } = nameof(WindowClauseItem).ToUpper();

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (WindowName is not null)
            visitor.Visit(WindowName);

        if (Definition is not null)
            visitor.Visit(Definition);

        base.AcceptChildren(ref visitor);
    }
}
