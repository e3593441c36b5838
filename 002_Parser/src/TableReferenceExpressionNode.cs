/*
 * A Teradata key value: a table reference and the expression that goes with it.
 */
using Parser.Base;
using Parser.Teradata;

/// <summary>
/// Pairs a qualified name with a Teradata expression; each setter parents its value to this node,
/// and either slot may stay null.
/// </summary>
internal sealed class TableReferenceExpressionNode : AstNode
{
    private QualifiedNameExpression _tableReference;
    private Parser.Teradata.Ast.Expression _expression;

    public TableReferenceExpressionNode(TextRange range) : base(range)
    {
    }

    /// <summary>
    /// Assigning a new reference does not detach the previous one; only the new value gets this
    /// node as its parent.
    /// </summary>
    [Child]
    internal QualifiedNameExpression TableReference
    {
        get => _tableReference;
        set
        {
            _tableReference = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal Parser.Teradata.Ast.Expression Expression
    {
        get => _expression;
        set
        {
            _expression = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(TableReferenceExpressionNode);

    /// <summary>
    /// Visits the table reference before the expression, skipping whichever is null, then runs the
    /// base walk.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (TableReference != null)
            visitor.Visit(TableReference);
        if (Expression != null)
            visitor.Visit(Expression);

        base.AcceptChildren(ref visitor);
    }
}
