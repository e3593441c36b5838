/*
 * Abstract base for function-call expressions, holding the function's name as an init-only child
 * parented to this node. This layer visits the name before passing on to the Expression base.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

public abstract class BaseFunctionExpression : Expression
{
    protected BaseFunctionExpression(
        TextRange textRange) : base(textRange)
    {
    }

    [Child] public FullName Name
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null)
        {
            visitor.Visit(Name);
        }

        base.AcceptChildren(ref visitor);
    }
}
