/*
 * One partition entry of a DATA_COMPRESSION option (DataCompressionNode.Partitions): a partition
 * number, or a range from First to Second.
 */
using Parser.Base;

internal sealed class TwoOperandNode2 : AstNode
{
    private SqlExpression _first;
    private SqlExpression _second;

    public TwoOperandNode2(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SqlExpression First
    {
        get => _first;
        set { _first = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SqlExpression Second
    {
        get => _second;
        set { _second = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(TwoOperandNode2);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (First != null) visitor.Visit(First);
        if (Second != null) visitor.Visit(Second);
        base.AcceptChildren(ref visitor);
    }
}
