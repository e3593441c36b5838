/*
 * Holds two optional expressions and two lazily created expression lists: a simple CASE, which
 * converts to the Omni simple CASE. Left and Right are attached to this node when set, and each
 * list is created on its first read with this node as its owner. A visitor sees Left, then Right,
 * then every non-null item of FirstList, then every non-null item of SecondList, and then the base
 * children.
 */
using Parser.Base;
using Parser.Teradata.Ast;

/// <summary>
/// Represents a node with two expressions and two expression lists.
/// </summary>
internal sealed class ExpressionListPairNode2(TextRange span) : Expression(span)
{
    private OwnedList<Expression>? _firstList;
    private OwnedList<Expression>? _secondList;
    private Expression? _left;
    private Expression? _right;

    /// <summary>
    /// Gets or sets the left expression.
    /// </summary>
    [Child]
    internal Expression? Left
    {
        get => _left;
        set
        {
            _left = value;
            // Assigning null just empties the slot, and no parent call is made.
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Gets or sets the right expression.
    /// </summary>
    [Child]
    internal Expression? Right
    {
        get => _right;
        set
        {
            _right = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Gets the first expression list.
    /// </summary>
    [Child]
    internal OwnedList<Expression> FirstList => _firstList ??= new OwnedList<Expression>(this);

    /// <summary>
    /// Gets the second expression list.
    /// </summary>
    [Child]
    internal OwnedList<Expression> SecondList => _secondList ??= new OwnedList<Expression>(this);

    // A simple CASE: the operand in Left, each WHEN value and its THEN result, the ELSE result in Right.
    public override Parser.Omni.Ast.Expression AsOmniExpression() => new Parser.Omni.Ast.SimpleCaseExpression(TextRange)
    {
        Selector = Left?.AsOmniExpression(),
        Conditions = FirstList.Select(a => a.AsOmniExpression()).ToArray(),
        Results = SecondList.Select(a => a.AsOmniExpression()).ToArray(),
        ElseResult = Right?.AsOmniExpression(),
    };

    /// <summary>
    /// Gets the node name for tree visualization.
    /// </summary>
    public override string NodeName => "OjfJoinFunction";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Left is not null)
            visitor.Visit(Left);

        if (Right is not null)
            visitor.Visit(Right);

        // Reading FirstList and SecondList here creates each list if none exists yet, so visiting
        // an untouched node allocates two empty lists.
        if (FirstList is not null)
        {
            foreach (var item in FirstList)
            {
                if (item is not null)
                    visitor.Visit(item);
            }
        }

        if (SecondList is not null)
        {
            foreach (var item in SecondList)
            {
                if (item is not null)
                    visitor.Visit(item);
            }
        }

        // Base children are visited last, after both lists.
        base.AcceptChildren(ref visitor);
    }
}
