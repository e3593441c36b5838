/*
 * Holds the numeric settings of a sequence: start, increment, minimum and maximum expressions,
 * plus an option-type enum. The four expressions are optional children, parented to this node on
 * assignment and visited in the order start, increment, minimum, maximum. The enum is plain state,
 * read through GetOptionType, and is never visited.
 */
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed class SequenceOptions2 : AstNode
{
    /// <summary>
    /// Stored independently of the four expressions; nothing here checks that the expressions that
    /// are set match this type.
    /// </summary>
    private SequenceOptionType optionType;
    private Expression startValue;
    private Expression incrementValue;
    private Expression minValue;
    private Expression maxValue;

    internal SequenceOptionType GetOptionType() => optionType;
    internal void SetOptionType(SequenceOptionType value) => optionType = value;

    [Child]
    internal Expression StartValue
    {
        get => startValue;
        set
        {
            startValue = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal Expression IncrementValue
    {
        get => incrementValue;
        set
        {
            incrementValue = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal Expression MinValue
    {
        get => minValue;
        set
        {
            minValue = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal Expression MaxValue
    {
        get => maxValue;
        set
        {
            maxValue = value;
            value?.SetParentNode(this);
        }
    }

    public SequenceOptions2(TextRange range) : base(range)
    {
    }

    public override string NodeName => StringResolver.GetString(-322515104);

    /// <summary>
    /// An unset value is skipped, so a node with only a start and a maximum gives the visitor
    /// exactly two expressions, in that order.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (startValue != null)
            visitor.Visit(startValue);
        if (incrementValue != null)
            visitor.Visit(incrementValue);
        if (minValue != null)
            visitor.Visit(minValue);
        if (maxValue != null)
            visitor.Visit(maxValue);
        base.AcceptChildren(ref visitor);
    }
}
