/*
 * Statement whose only child is a quoted string literal. The setter parents the literal to this
 * statement, and AcceptChildren visits it, when present, before the base traversal.
 */
using Parser.Base;

internal sealed class ExpressionStatement2 : Parser.TSQL.Base.Ast.Statement
{
    private QuotedStringLiteral _expression;

    public ExpressionStatement2(TextRange textRange) : base(textRange) { }

    [Child]
    internal QuotedStringLiteral Expression
    {
        get => _expression;
        set
        {
            _expression = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322554602);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression != null)
        {
            visitor.Visit(Expression);
        }
        base.AcceptChildren(ref visitor);
    }
}
