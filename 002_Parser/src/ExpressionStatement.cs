/*
 * Statement node that holds one expression child. The setter reparents the child to this
 * statement, and traversal visits it, when set, before the base statement's children. A node with
 * no expression just defers to the base traversal.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

#nullable enable
internal sealed class ExpressionStatement : Statement
{
    private SimpleName expression;
    public ExpressionStatement(TextRange a) : base(a)
    {
    }
    [Child]
    internal SimpleName Expression
    {
        set
        {
            this.expression = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.expression;
        }
    }
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322556236);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor a)
    {
        if (this.Expression != null)
        {
            a.Visit(this.Expression);
        }
        base.AcceptChildren<TVisitor>(ref a);
    }
}
