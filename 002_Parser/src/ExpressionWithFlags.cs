/*
 * Wraps one expression with two independent boolean flags. The expression is a child parented to
 * this node and is the only thing visited. The flags are plain state behind GetIsFlagA/SetIsFlagA
 * and GetIsFlagB/SetIsFlagB and may be set in any combination.
 */
using Parser.Base;
using Parser.Teradata.Ast;

internal sealed class ExpressionWithFlags : AstNode
{
    private bool isFlagA;
    private bool isFlagB;
    private Expression expression;

    internal bool GetIsFlagA() => isFlagA;
    internal void SetIsFlagA(bool value) => isFlagA = value;
    internal bool GetIsFlagB() => isFlagB;
    internal void SetIsFlagB(bool value) => isFlagB = value;

    [Child]
    internal Expression Expression
    {
        get => expression;
        set
        {
            expression = value;
            value?.SetParentNode(this);
        }
    }

    public ExpressionWithFlags(TextRange range) : base(range)
    {
    }

    public override string NodeName => StringResolver.GetString(-322620511);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (expression != null)
            visitor.Visit(expression);
        base.AcceptChildren(ref visitor);
    }
}
