/*
 * Statement node that holds a condition expression and a statement governed by it. Each setter
 * makes this node the parent of the child it is given. AcceptChildren visits the condition before
 * the then-statement, skips either one when it is null, then defers to the base.
 */
using Parser.Base;

internal sealed class ConditionalStatement7 : Parser.TSQL.Base.Ast.Statement
{
    private SqlExpression myCondition;
    private Parser.TSQL.Base.Ast.Statement myThenStatement;

    public ConditionalStatement7(TextRange textRange) : base(textRange)
    {
    }

    [Child] internal SqlExpression Condition
    {
        get => myCondition;
        set
        {
            myCondition = value;
            // Assigning null clears the slot and sets no parent.
            value?.SetParentNode(this);
        }
    }

    [Child] internal Parser.TSQL.Base.Ast.Statement ThenStatement
    {
        get => myThenStatement;
        set
        {
            myThenStatement = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322546803);

    public override void AcceptChildren<Visitor>(ref Visitor visitor)
    {
        {
            var child = Condition;
            if (child is not null) visitor.Visit(child);
        }

        {
            var child = ThenStatement;
            if (child is not null) visitor.Visit(child);
        }

        base.AcceptChildren(ref visitor);
    }
} // class ConditionalStatement7
