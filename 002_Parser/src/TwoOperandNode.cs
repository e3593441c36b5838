/*
 * The end bound of a window frame extent (the End child of the extent node in StatementAndClauseNodes.cs); as a
 * BETWEEN frame extent, its two bounds.
 */
using Parser.Base;

internal sealed class TwoOperandNode : AstNode
{
    private WindowFrameBound _first;
    private WindowFrameBound _second;

    public TwoOperandNode(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal WindowFrameBound First
    {
        get => _first;
        set { _first = value; value?.SetParentNode(this); }
    }

    [Child]
    internal WindowFrameBound Second
    {
        get => _second;
        set { _second = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(TwoOperandNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (First != null) visitor.Visit(First);
        if (Second != null) visitor.Visit(Second);
        base.AcceptChildren(ref visitor);
    }
}
