/*
 * Syntax node holding a single Db2 expression as its only child; setting Expression parents it to
 * this node, and AcceptChildren visits it, when set, before the base node's children.
 */
using Parser.Base;

#pragma warning disable CS1591

internal sealed class ExpressionWrapper3 : AstNode
{
    private Parser.Db2.Ast.Expression _expression;

    public ExpressionWrapper3(TextRange range)
        : base(range)
    {
    }

    [Child]
    internal Parser.Db2.Ast.Expression Expression
    {
        get => this._expression;
        set
        {
            this._expression = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322513790);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Expression != null)
        {
            visitor.Visit(this.Expression);
        }
        base.AcceptChildren(ref visitor);
    }
}
#pragma warning restore CS1591
