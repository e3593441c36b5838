/*
 * Holds an expression tagged with an OdbcExpressionType, carrying a standard function call, a
 * string literal or both as children. Each non-null child is linked to this node and visited,
 * function before literal.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class OdbcExpression : BaseFunctionExpression
{
    private readonly OdbcExpressionType type;

    private StandardFunctionExpression function;

    private StringLiteral literal;

    public OdbcExpression(TextRange textRange) : base(textRange) { }

    [Child]
    public StandardFunctionExpression Function
    {
        get => function;
        init
        {
            function = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public StringLiteral Literal
    {
        get => literal;
        init
        {
            literal = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Type is a plain value, not a child, so it is never visited. A visitor must read it directly
    /// to know which form this node holds.
    /// </summary>
    public OdbcExpressionType Type
    {
        get => type;
        init => type = value;
    }

    public override string NodeName => nameof(OdbcExpression);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Function != null)
            visitor.Visit(Function);
        if (Literal != null)
            visitor.Visit(Literal);
        base.AcceptChildren(ref visitor);
    }
}
