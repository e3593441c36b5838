/*
 * Two expression lists that belong together (left and right).
 */
using Parser.Base;
using Parser.Teradata;

/// <summary>
/// Holds two ordered lists of Teradata expressions, each created on first read with this node as
/// owner. AcceptChildren visits every non-null left expression before every non-null right one,
/// then the base children.
/// </summary>
internal sealed class ExpressionListPairNode : AstNode
{
    /// <summary>
    /// Both fields stay null until the matching property is first read.
    /// </summary>
    private OwnedList<Parser.Teradata.Ast.Expression> _leftExpressions;
    private OwnedList<Parser.Teradata.Ast.Expression> _rightExpressions;

    public ExpressionListPairNode(TextRange range) : base(range)
    {
    }

    [Child]
    internal OwnedList<Parser.Teradata.Ast.Expression> LeftExpressions => _leftExpressions ??= new OwnedList<Parser.Teradata.Ast.Expression>(this);

    [Child]
    internal OwnedList<Parser.Teradata.Ast.Expression> RightExpressions => _rightExpressions ??= new OwnedList<Parser.Teradata.Ast.Expression>(this);

    public override string NodeName => nameof(ExpressionListPairNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // This goes through the properties, not the fields, so a visit creates both lists;
        // afterwards neither field is null, though either may be empty.
        foreach (var item in LeftExpressions)
            if (item != null)
                visitor.Visit(item);
        foreach (var item in RightExpressions)
            if (item != null)
                visitor.Visit(item);

        base.AcceptChildren(ref visitor);
    }
}
