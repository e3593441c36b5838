/*
 * Percentile function node built on TypedNodeBase that holds the function type as a plain field
 * and has three children: a value expression, an ordering entry and a partition expression list.
 * Children are parented on assignment and visited in the order value, order, partition when
 * present, before the base visit.
 */
#pragma warning disable nullable

internal sealed class PercentileFunction : global::TypedNodeBase
{
    /// <summary>
    /// The function type changes only through SetPercentileType and, not being a child, is never
    /// reached by visitors.
    /// </summary>
    private global::Parser.TSQL.Base.PercentileFunctionType percentileFunctionType;
    private global::SqlExpression _value;
    private global::ConstraintEntry _order;
    private global::ExpressionList2 _partition;

    public PercentileFunction(global::Parser.Base.TextRange textRange) : base(textRange) { }

    internal global::Parser.TSQL.Base.PercentileFunctionType GetPercentileType() => percentileFunctionType;
    internal void SetPercentileType(global::Parser.TSQL.Base.PercentileFunctionType value) => percentileFunctionType = value;

    [global::Parser.Base.Child]
    internal global::SqlExpression Value
    {
        get => _value;
        set { _value = value; value?.SetParentNode(this); }
    }

    [global::Parser.Base.Child]
    internal global::ConstraintEntry Order
    {
        get => _order;
        set { _order = value; value?.SetParentNode(this); }
    }

    [global::Parser.Base.Child]
    internal global::ExpressionList2 Partition
    {
        get => _partition;
        set { _partition = value; value?.SetParentNode(this); }
    }

    public override string NodeName => global::StringResolver.GetString(-322542763);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Value != null)
            visitor.Visit(Value);
        if (Order != null)
            visitor.Visit(Order);
        if (Partition != null)
            visitor.Visit(Partition);
        base.AcceptChildren(ref visitor);
    }
}
