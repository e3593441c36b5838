/*
 * Holds a statement with one SimpleName child named Expression and an isOrdered flag. The child is
 * reparented on assignment and visited if non-null. The flag is a plain field, reached through
 * GetIsOrdered and SetIsOrdered, and is never visited.
 */
using Parser.Base;

internal sealed class SkipStatementNode : Parser.TSQL.Base.Ast.Statement
{
    [Child]
    internal SimpleName Expression
    {
        get => expression;
        set
        {
            expression = value;
            value?.SetParentNode(this);
        }
    }
    
    private SimpleName expression;

    private bool isOrdered;

    public SkipStatementNode(TextRange range)
        : base(range)
    {
    }

    internal bool GetIsOrdered()
    {
        return isOrdered;
    }

    internal void SetIsOrdered(bool value)
    {
        isOrdered = value;
    }

    public override string NodeName => StringResolver.GetString(-322537388);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression != null)
            visitor.Visit(Expression);
        base.AcceptChildren(ref visitor);
    }
}
