/*
 * CREATE DEFAULT name AS expression: the name in Identifier, the value in Expression.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

/// <summary>
/// Holds two children, the created name and its value expression. The setters link each one to this
/// statement as parent, and AcceptChildren visits the name, then the expression, skipping either
/// when unset.
/// </summary>
internal sealed class IdentifierExpressionPair : Statement
{
    private FullyQualifiedNameNode _identifier;
    private SqlExpression _expression;

    public IdentifierExpressionPair(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal FullyQualifiedNameNode Identifier
    {
        get => _identifier;
        set { _identifier = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SqlExpression Expression
    {
        get => _expression;
        set { _expression = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(IdentifierExpressionPair);

    /// <summary>
    /// A visitor therefore meets the name before the expression that gives its value.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Identifier != null) visitor.Visit(Identifier);
        if (Expression != null) visitor.Visit(Expression);
        base.AcceptChildren(ref visitor);
    }
}
