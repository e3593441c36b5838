/*
 * Wraps a return statement whose body is a single SimpleName child; the setter reparents it, and
 * AcceptChildren visits it, if present, before the base children.
 */
using Parser.Base;

internal sealed class ReturnStatementNode : Parser.TSQL.Base.Ast.Statement
{
    [Child]
    internal SimpleName Body
    {
        get => body;
        set
        {
            body = value;
            value?.SetParentNode(this);
        }
    }
    
    private SimpleName body;

    public ReturnStatementNode(TextRange range)
        : base(range)
    {
    }

    public override string NodeName => StringResolver.GetString(-322556050);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Body != null)
            visitor.Visit(Body);
        base.AcceptChildren(ref visitor);
    }
}
