/*
 * Node for a percentile function call. Type records which variant was parsed, Number holds its
 * argument expression, and optional ORDER BY and PARTITION BY clauses follow. Type is a plain
 * value rather than a child, so visitors learn it only by reading the property.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents PercentileFunction.
/// </summary>
public sealed class PercentileFunction : SpecificFunction
{
    /// <summary>
    /// type
    /// </summary>
    public PercentileFunctionType Type { get; init; }

    /// <inheritdoc />
    public PercentileFunction(TextRange textRange)
        : base(textRange)
    {
    }

    /// <summary>
    /// expr
    /// type expr
    /// </summary>
    [Child]
    public Expression? Number
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// order_by_clause
    /// </summary>
    [Child]
    public OrderByClause? OrderByClause
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// partition_by_clause
    /// </summary>
    [Child]
    public PartitionByClause? Partition
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }
    /// <inheritdoc />
    public override string NodeName => nameof(PercentileFunction);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Visits Number, then the ORDER BY clause, then the PARTITION BY clause, each only when
        // present, before handing on to the base function traversal.
        if (Number is not null) visitor.Visit(Number);
        if (OrderByClause is not null) visitor.Visit(OrderByClause);
        if (Partition is not null) visitor.Visit(Partition);

        base.AcceptChildren(ref visitor);
    }
}
