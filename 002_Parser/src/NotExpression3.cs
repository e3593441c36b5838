/*
 * A Db2 NOT and its operand. It converts to and from the neutral NotExpression, the operand through
 * its own conversion, as DbUnaryExpression does for unary plus and minus.
 */
using Parser.Base;
using Parser.Db2.Ast;

internal sealed class NotExpression3 : Expression
{
    private Expression _operand;

    public NotExpression3(TextRange range) : base(range)
    {
    }

    internal NotExpression3(Parser.Omni.Ast.NotExpression expression) : this(expression.TextRange)
    {
        Operand = FromOmniExpression(expression.Expression);
    }

    [Child]
    internal Expression Operand
    {
        get => _operand;
        set
        {
            _operand = value;
            value?.SetParentNode(this);
        }
    }

    public override Parser.Omni.Ast.Expression AsOmniExpression() => new Parser.Omni.Ast.NotExpression(TextRange)
    {
        Expression = Operand?.AsOmniExpression(),
    };

    public override string NodeName => nameof(NotExpression3);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Operand != null)
            visitor.Visit(Operand);

        base.AcceptChildren(ref visitor);
    }
}
