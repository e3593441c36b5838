/*
 * Base of the expression nodes that carry one optional window body (an OVER clause, a
 * FourPartNode): the printers write it after the keyword and its empty parentheses, and match
 * the derived nodes where an expression stands. The setter parents the body to this node, and
 * traversal visits it before the base children.
 */
using Parser.Base;

internal abstract class SingleBodyStatement : TypedNodeBase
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
