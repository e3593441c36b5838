/*
 * Wraps a single FuncDeclInType child, links it to this node when set, and passes it to a visitor
 * only when it is not null.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public class MapOrderFuncDeclaration(TextRange textRange) : AstNode(textRange)
{
    [Child] public FuncDeclInType FuncDeclInType
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => NodeNameProvider.GetString(-322540248);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (FuncDeclInType != null)
            visitor.Visit(FuncDeclInType);
        base.AcceptChildren(ref visitor);
    }
}
