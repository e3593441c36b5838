/*
 * Wraps one expression as its own syntax-tree node. Setting Expression makes this node the
 * expression's parent, and a visitor walks that expression, when one is set, before the base
 * children.
 */
using Parser.Base;
using Parser.Teradata.Ast;

internal sealed class WrappedExpression2 : AstNode
{
    private Expression expression;

    [Child]
    internal Expression Expression
    {
        get
        {
            return expression;
        }
        set
        {
            expression = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322518280);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression != null)
        {
            visitor.Visit(Expression);
        }
        base.AcceptChildren(ref visitor);
    }

    public WrappedExpression2(TextRange textRange)
        : base(textRange)
    {
    }
}
