/*
 * Models T-SQL SET and PRINT statements as tree nodes. Their SimpleName children are parented to
 * the statement when assigned, and AcceptChildren visits the children that are present before the
 * base statement's own children.
 */
using Parser.Base;

internal sealed class SetStatement3 : Parser.TSQL.Base.Ast.Statement
{
    private SimpleName _left;
    private SimpleName _right;

    public SetStatement3(
        TextRange range
    )
        : base(range)
    {
    }

    [Child] internal SimpleName Left
    {
        get => _left;
        set
        {
            // Assigning null clears the slot and calls nothing; the node held before is left as it
            // was.
            _left = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal SimpleName Right
    {
        get => _right;
        set
        {
            _right = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322552866);

    public override void AcceptChildren<TVisitor>(
        ref TVisitor visitor
    )
    {
        // Left is visited before Right; a missing side is skipped.
        if (Left != null) visitor.Visit(Left);
        if (Right != null) visitor.Visit(Right);
        base.AcceptChildren(ref visitor);
    }
}

internal sealed class PrintStatement : Parser.TSQL.Base.Ast.Statement
{
    private SimpleName _expression;

    public PrintStatement(
        TextRange range
    )
        : base(range)
    {
    }

    [Child] internal SimpleName Expression
    {
        get => _expression;
        set
        {
            _expression = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322542026);

    public override void AcceptChildren<TVisitor>(
        ref TVisitor visitor
    )
    {
        // A PRINT without an Expression visits only base children.
        if (Expression != null) visitor.Visit(Expression);
        base.AcceptChildren(ref visitor);
    }
}
