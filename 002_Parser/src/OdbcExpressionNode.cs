/*
 * An ODBC escape in braces: { fn call } with the call in LeftOperand, or { d | t | ts 'text' }
 * with the literal in RightOperand; the escape kind is held as its type.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class OdbcExpressionNode : TypedNodeBase
{
    private OdbcExpressionType _expressionType;
    private QueryOptionsNode _leftOperand;
    private QuotedStringLiteral _rightOperand;

    public OdbcExpressionNode(TextRange textRange) : base(textRange)
    {
    }

    internal OdbcExpressionType GetExpressionType() => _expressionType;

    internal void SetExpressionType(OdbcExpressionType value) => _expressionType = value;

    [Child]
    internal QueryOptionsNode LeftOperand
    {
        get => _leftOperand;
        set { _leftOperand = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QuotedStringLiteral RightOperand
    {
        get => _rightOperand;
        set { _rightOperand = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(OdbcExpressionNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (LeftOperand != null) visitor.Visit(LeftOperand);
        if (RightOperand != null) visitor.Visit(RightOperand);
        base.AcceptChildren(ref visitor);
    }
}
