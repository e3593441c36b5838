/*
 * One WHEN ... THEN pair of a CASE expression (CaseExpression.WhenClauses).
 */
using Parser.Base;

internal sealed class ExpressionPairStatement : AstNode
{
    public ExpressionPairStatement(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(ExpressionPairStatement);
}
