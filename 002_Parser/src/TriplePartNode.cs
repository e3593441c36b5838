/*
 * A DBCC clause with up to three expression arguments.
 */
using Parser.Base;

/// <summary>
/// Holds up to three expression children, each set on its own; a setter stores the value and makes
/// this node the parent of a non-null one. AcceptChildren visits First, Second and Third in that
/// order, skipping empty slots, then the base node.
/// </summary>
internal sealed class TriplePartNode : AstNode
{
    private SqlExpression _first;
    private SqlExpression _second;
    private SqlExpression _third;

    public TriplePartNode(TextRange textRange) : base(textRange)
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

    [Child]
    internal SqlExpression Third
    {
        get => _third;
        set { _third = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(TriplePartNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (First != null) visitor.Visit(First);
        if (Second != null) visitor.Visit(Second);
        if (Third != null) visitor.Visit(Third);
        // Base children come after the three arguments.
        base.AcceptChildren(ref visitor);
    }
}
