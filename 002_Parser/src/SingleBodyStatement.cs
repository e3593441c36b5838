/*
 * Base of the statement-like nodes that carry one optional window body (an OVER clause, a
 * FourPartNode): the printers write it after the keyword and its empty parentheses. The setter
 * parents the body to this node, and traversal visits it before the base statement's children.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal abstract class SingleBodyStatement : Statement
{
    private FourPartNode _body;

    protected SingleBodyStatement(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal FourPartNode Body
    {
        get => _body;
        set
        {
            _body = value;
            value?.SetParentNode(this);
        }
    }

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Body != null)
        {
            visitor.Visit(Body);
        }
        base.AcceptChildren(ref visitor);
    }
}
