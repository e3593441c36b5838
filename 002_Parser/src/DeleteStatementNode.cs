/*
 * Represents a delete statement as three optional expression children: a target, a source and a
 * condition. It derives from the T-SQL Statement base, and each setter makes this node the parent
 * of the assigned expression. AcceptChildren visits target, source and condition in that order,
 * skipping nulls, before the base class's children.
 */
using Parser.Base;

internal sealed class DeleteStatementNode : Parser.TSQL.Base.Ast.Statement
{
    [Child]
    internal SqlExpression Target
    {
        get => target;
        set
        {
            target = value;
            value?.SetParentNode(this);
        }
    }
    
    private SqlExpression target;

    [Child]
    internal SqlExpression Source
    {
        get => source;
        set
        {
            source = value;
            value?.SetParentNode(this);
        }
    }
    
    private SqlExpression source;

    [Child]
    internal SqlExpression Condition
    {
        get => condition;
        set
        {
            condition = value;
            value?.SetParentNode(this);
        }
    }
    
    private SqlExpression condition;

    public DeleteStatementNode(TextRange range)
        : base(range)
    {
    }

    public override string NodeName => StringResolver.GetString(-322559023);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null)
            visitor.Visit(Target);
        if (Source != null)
            visitor.Visit(Source);
        if (Condition != null)
            visitor.Visit(Condition);
        base.AcceptChildren(ref visitor);
    }
}
