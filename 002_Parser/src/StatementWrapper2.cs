/*
 * Wraps one optional SimpleName as a statement node, so that a name can stand where a Statement is
 * expected. AcceptChildren visits the name, when it is set, before the base class's children.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class StatementWrapper2 : Statement
{
    private SimpleName? _innerStatement;

    public StatementWrapper2(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SimpleName? InnerStatement
    {
        get => _innerStatement;
        set
        {
            _innerStatement = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322559958);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (InnerStatement != null) visitor.Visit(InnerStatement);

        base.AcceptChildren(ref visitor);
    }
}
