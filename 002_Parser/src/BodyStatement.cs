/*
 * A clause made of a keyword and one name, held in Body.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class BodyStatement : Statement
{
    private SimpleName _body;

    public BodyStatement(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SimpleName Body
    {
        get => _body;
        set { _body = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(BodyStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Body != null) visitor.Visit(Body);
        base.AcceptChildren(ref visitor);
    }
}
