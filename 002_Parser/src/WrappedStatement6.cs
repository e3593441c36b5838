/*
 * Statement node with a single optional simple-name child, Body. Assigning Body makes this
 * statement the new node's parent, and the visitor walk visits Body, when set, before the children
 * handled by the base class.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class WrappedStatement6 : Statement
{
    private SimpleName? _body;

    public WrappedStatement6(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    internal SimpleName? Body
    {
        get => _body;
        set
        {
            _body = value;
            value?.SetParentNode(this);
        }
    }
    
    public override string NodeName => StringResolver.GetString(-322556810);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Body is not null)
        {
            visitor.Visit(Body);
        }

        base.AcceptChildren(ref visitor);
    }
}
