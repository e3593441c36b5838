/*
 * Statement node that wraps a single body child. The setter reparents the body to this statement,
 * and traversal visits the body, if set, before the base statement's own children.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

#nullable enable
internal sealed class WrapperStatement4 : Statement
{
    private SimpleName body;
    public WrapperStatement4(TextRange a) : base(a)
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
            return StringResolver.GetString(-322556223);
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
