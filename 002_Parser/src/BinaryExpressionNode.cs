/*
 * The argument list of a DBCC clause with a leading and an optional second expression (Left,
 * Right) and WITH options (Children).
 */
using Parser.Base;

internal sealed class BinaryExpressionNode : AstNode
{
    private SqlExpression _left;
    private SqlExpression _right;
    /// <summary>
    /// Created on the first read of Children, with this node as owner, and stays null until then.
    /// </summary>
    private OwnedList<ConstraintNode3> _children;

    public BinaryExpressionNode(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SqlExpression Left
    {
        get => _left;
        // Setting a value also marks this node as the expression's parent, and null leaves the
        // slot empty.
        set { _left = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SqlExpression Right
    {
        get => _right;
        set { _right = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<ConstraintNode3> Children => _children ??= new OwnedList<ConstraintNode3>(this);

    public override string NodeName => nameof(BinaryExpressionNode);

    /// <summary>
    /// Visits Left, then Right, then each non-null option in list order.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Left != null) visitor.Visit(Left);
        if (Right != null) visitor.Visit(Right);
        // Reads the field rather than Children, so walking a node with no options does not
        // allocate an empty list.
        if (_children != null)
            foreach (var item in _children)
                if (item != null) visitor.Visit(item);
        base.AcceptChildren(ref visitor);
    }
}
