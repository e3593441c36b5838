/*
 * Statement holding a single expression, which is visited, when present, before the base
 * statement's children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ExecuteDynamicSql : Statement
{
    private Expression _expression;

    public ExecuteDynamicSql(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    public Expression Expression
    {
        get => _expression;
        // Expression has a public setter rather than init, so it can be replaced after
        // construction; each assignment links the new value to this node.
        set
        {
            _expression = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(ExecuteDynamicSql);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression != null) visitor.Visit(Expression);
        base.AcceptChildren(ref visitor);
    }
}
