/*
 * A Db2 unary plus or minus and its operand. It converts to and from the neutral
 * UnaryExpression, mapping the operator by name (Positive, Negative) and the operand through its
 * own conversion.
 */
using Parser.Base;
using Parser.Db2;
using Parser.Db2.Ast;

internal sealed class DbUnaryExpression : Expression
{
    /// <summary>
    /// Holds the default value of UnaryOperatorType until the constructor from an Omni node, or a
    /// caller, sets it through SetOperatorType.
    /// </summary>
    private UnaryOperatorType _operatorType;
    private Expression _operand;

    public DbUnaryExpression(TextRange range) : base(range)
    {
    }

    internal DbUnaryExpression(Parser.Omni.Ast.UnaryExpression expression) : this(expression.TextRange)
    {
        // Any Omni operator other than Positive or Negative becomes Invalid rather than throwing,
        // so conversion still yields a node for an unexpected operator.
        SetOperatorType(expression.OperatorType switch
        {
            Parser.Omni.UnaryOperatorType.Positive => UnaryOperatorType.Positive,
            Parser.Omni.UnaryOperatorType.Negative => UnaryOperatorType.Negative,
            _ => UnaryOperatorType.Invalid,
        });
        // Assigned through the Operand property, not the field, so that the converted operand gets
        // this node as its parent.
        Operand = FromOmniExpression(expression.Expression);
    }

    internal UnaryOperatorType GetOperatorType() => _operatorType;

    internal void SetOperatorType(UnaryOperatorType value) => _operatorType = value;

    [Child]
    internal Expression Operand
    {
        get => _operand;
        set
        {
            _operand = value;
            // A null operand is stored as is and gets no parent link.
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Mirrors the constructor's mapping, so Positive and Negative round-trip unchanged and
    /// everything else becomes Omni Invalid. A null Operand gives a null Expression instead of an
    /// exception.
    /// </summary>
    public override Parser.Omni.Ast.Expression AsOmniExpression() => new Parser.Omni.Ast.UnaryExpression(TextRange)
    {
        OperatorType = GetOperatorType() switch
        {
            UnaryOperatorType.Positive => Parser.Omni.UnaryOperatorType.Positive,
            UnaryOperatorType.Negative => Parser.Omni.UnaryOperatorType.Negative,
            _ => Parser.Omni.UnaryOperatorType.Invalid,
        },
        Expression = Operand?.AsOmniExpression(),
    };

    public override string NodeName => nameof(DbUnaryExpression);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // The operand is visited before the base children, and only when it is set.
        if (Operand != null)
            visitor.Visit(Operand);

        base.AcceptChildren(ref visitor);
    }
}
