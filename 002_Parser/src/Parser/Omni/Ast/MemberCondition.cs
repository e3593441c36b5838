/*
 * Expression node pairing an operand Expression with a NestedTable identifier and a Not flag.
 * Expression is visited before NestedTable, and the flag is never visited.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class MemberCondition(TextRange textRange) : Expression(textRange)
{
    [Child] public Expression Expression
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public Identifier NestedTable
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Not is false when the initializer leaves it out.
    /// </summary>
    public bool Not { get; init; }

    public override string NodeName => NodeNameProvider.GetString(-322540522);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression != null) visitor.Visit(Expression);
        if (NestedTable != null) visitor.Visit(NestedTable);
        base.AcceptChildren(ref visitor);
    }
}
