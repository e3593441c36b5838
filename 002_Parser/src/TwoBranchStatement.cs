/*
 * Statement node with two optional SimpleName children, ThenStatement and ElseStatement. Each
 * setter parents the child here, and visitors see ThenStatement before ElseStatement, skipping
 * either one when it is unset.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class TwoBranchStatement : Statement
{
    private SimpleName? _thenStatement;
    private SimpleName? _elseStatement;

    public TwoBranchStatement(TextRange range) : base(range)
    {
    }

    [Child]
    internal SimpleName? ThenStatement
    {
        get => _thenStatement;
        set { _thenStatement = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SimpleName? ElseStatement
    {
        get => _elseStatement;
        set { _elseStatement = value; value?.SetParentNode(this); }
    }


    public override string NodeName => "Semantic Modify Queue Statement Node";

    /// <summary>
    /// The base walk runs last, after both branches have been visited.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ThenStatement != null)
        {
            visitor.Visit(ThenStatement);
        }

        if (ElseStatement != null)
        {
            visitor.Visit(ElseStatement);
        }

        base.AcceptChildren(ref visitor);
    }
}
