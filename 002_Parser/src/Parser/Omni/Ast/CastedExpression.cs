/*
 * Pairs an expression with the Identifier of the type it is cast to, visiting the expression
 * first.
 */
using Parser.Base;

namespace Parser.Omni.Ast;
/// <inheritdoc/>
public sealed class CastedExpression : Expression
{
    private Expression? _expression;
    private Identifier? _typeName;

    /// <summary>
    /// Приводимое выражение.
    /// </summary>
    [Child]
    public required Expression? Expression
    {
        get => _expression;
        // Uses set rather than init, so the expression can be replaced after construction; the new
        // value is linked to this node, while the replaced one keeps its old parent link.
        set
        {
            _expression = value;
            value?.SetParentNode(this);
        }
    }
    /// <summary>
    /// ТИП, к которому приводится выражение.
    /// </summary>
    [Child]
    public required Identifier? TypeName
    {
        get => _typeName;
        set
        {
            _typeName = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Without SetsRequiredMembers, both Expression and TypeName must be named in the initializer,
    /// though null is allowed.
    /// </summary>
    public CastedExpression(TextRange textRange)
        : base(textRange)
    {

    }

    public override string NodeName => "приведенное_выражение";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression != null)
        {
            visitor.Visit(Expression);
        }
        if (TypeName != null)
        {
            visitor.Visit(TypeName);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
