/*
 * A T-SQL statement whose only content is one simple-name child called Body. Assigning Body sets
 * this node as its parent, and visitors see it, when present, before the base class's children.
 */
using Parser.Base;

internal sealed class WrapperStatement7 : Parser.TSQL.Base.Ast.Statement
{
    private SimpleName body;

    public WrapperStatement7(TextRange textRange) : base(textRange)
    {
    }

    [Child] internal SimpleName Body 
    {
        get => this.body;
        set
        {
            this.body = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322559500);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Body != null)
            visitor.Visit(Body);

        base.AcceptChildren(ref visitor);
    }
}
