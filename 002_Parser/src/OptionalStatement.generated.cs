/*
 * A T-SQL statement with an 'all' flag and one simple-name Body child. The flag is plain data
 * outside the visit, while Body, when set, is reparented on assignment and visited before the base
 * class's children.
 */
using Parser.Base;

internal sealed class OptionalStatement : Parser.TSQL.Base.Ast.Statement
{
    private bool all;
    private SimpleName body;

    public OptionalStatement(TextRange textRange) : base(textRange)
    {
    }

    internal bool GetAll() => this.all;

    internal void SetAll(bool value) => this.all = value;

    [Child] internal SimpleName Body 
    {
        get => this.body;
        set
        {
            this.body = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322556780);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Body != null)
            visitor.Visit(Body);

        base.AcceptChildren(ref visitor);
    }
}
