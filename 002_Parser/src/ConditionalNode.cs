/*
 * One ordering item of a Teradata ORDER BY: an expression, possibly negated (descending).
 */
using Parser.Base;
using Parser.Teradata;

/// <summary>
/// Pairs a Teradata ordering expression with a negation flag; only the expression is a child, so
/// traversal reaches it and the flag is seen only through its getter.
/// </summary>
internal sealed class ConditionalNode : AstNode
{
    private Parser.Teradata.Ast.Expression _expression;
    private bool _isNegated;

    public ConditionalNode(TextRange range) : base(range)
    {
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

    /// <summary>
    /// Returns false until SetIsNegated is called, since the field starts at its default value.
    /// </summary>
    internal bool GetIsNegated() => _isNegated;

    internal void SetIsNegated(bool value) => _isNegated = value;

    public override string NodeName => nameof(ConditionalNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression != null)
            visitor.Visit(Expression);

        base.AcceptChildren(ref visitor);
    }
}
