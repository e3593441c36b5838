using Parser.Base;

namespace Parser.Omni.Ast;

/// <summary>
/// Expression node combining two operand expressions with a MultisetOperationType and a
/// DistinctionType. The operands are linked on assignment and visited first to second.
/// </summary>
public sealed class MultisetOperation(TextRange textRange) : Expression(textRange)
{
    [Child] public Expression NestedTable1
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public Expression NestedTable2
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Both enums are nullable, so null marks a value the initializer did not set, which is
    /// distinct from every enum member. Neither value is visited.
    /// </summary>
    public MultisetOperationType? Operation { get; init; }
    public DistinctionType? Distinction { get; init; }

    public override string NodeName => NodeNameProvider.GetString(-322539597);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (NestedTable1 != null) visitor.Visit(NestedTable1);
        if (NestedTable2 != null) visitor.Visit(NestedTable2);
        base.AcceptChildren(ref visitor);
    }
}
