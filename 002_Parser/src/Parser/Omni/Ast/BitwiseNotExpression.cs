/*
 * Wraps the single operand of a bitwise NOT and gives it to a visitor. The constructor does not
 * set required members, so the operand must be named in the object initializer, though it may
 * still be null and is then skipped.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

/// <summary>
/// Унарная операция битовой отрицания. Оператор "~".
/// </summary>
public sealed class BitwiseNotExpression : Expression
{
    private Expression _expression;

    [Child]
    public required Expression Expression
    {
        get => _expression;
        init
        {
            _expression = value;
            value?.SetParentNode(this);
        }
    }

    public BitwiseNotExpression(TextRange textRange)
        : base(textRange)
    {
    }

    public override string NodeName => "битовое_отрицание";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression != null)
        {
            visitor.Visit(Expression);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
