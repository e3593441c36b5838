/*
 * Statement node around a single body child. Assigning the body stores it and reparents it to this
 * statement, and traversal visits the body, when present, ahead of the base statement's own
 * children.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

#nullable enable
internal sealed class WrappedStatement5 : Statement
{
    private SimpleName body;
    public WrappedStatement5(TextRange a) : base(a)
    {
    }
    [Child]
    internal SimpleName Body
    {
        set
        {
            this.body = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.body;
        }
    }
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322559921);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor a)
    {
        if (this.Body != null)
        {
            a.Visit(this.Body);
        }
        base.AcceptChildren<TVisitor>(ref a);
    }
}
