/*
 * Options of a Teradata query: four flags, the ordering items, and two literal lists.
 */
using Parser.Base;
using Parser.Teradata;

internal sealed class SelectQueryNode : AstNode
{
    /// <summary>
    /// The four flags are plain fields, not children, so AcceptChildren never visits them; each is
    /// false until its setter runs.
    /// </summary>
    private bool _firstOption;
    private bool _secondOption;
    private bool _thirdOption;
    private bool _fourthOption;
    /// <summary>
    /// The three lists stay null until their properties are first read, and each is then created
    /// with this node as its owner.
    /// </summary>
    private OwnedList<ExpressionListNode3> _orderItems;
    private OwnedList<NamedNodeBase> _leftExpressions;
    private OwnedList<NamedNodeBase> _rightExpressions;

    public SelectQueryNode(TextRange range) : base(range)
    {
    }

    internal bool GetFirstOption() => _firstOption;

    internal void SetFirstOption(bool value) => _firstOption = value;

    internal bool GetSecondOption() => _secondOption;

    internal void SetSecondOption(bool value) => _secondOption = value;

    internal bool GetThirdOption() => _thirdOption;

    internal void SetThirdOption(bool value) => _thirdOption = value;

    internal bool GetFourthOption() => _fourthOption;

    internal void SetFourthOption(bool value) => _fourthOption = value;

    [Child]
    internal OwnedList<ExpressionListNode3> OrderItems => _orderItems ??= new OwnedList<ExpressionListNode3>(this);

    [Child]
    internal OwnedList<NamedNodeBase> LeftExpressions => _leftExpressions ??= new OwnedList<NamedNodeBase>(this);

    [Child]
    internal OwnedList<NamedNodeBase> RightExpressions => _rightExpressions ??= new OwnedList<NamedNodeBase>(this);

    public override string NodeName => nameof(SelectQueryNode);

    /// <summary>
    /// The visit order is every order item, then the left list, then the right list, each in list
    /// order with null entries skipped, and the base class's children last.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Going through the properties instead of the fields creates any list that was still null,
        // so after one visit all three fields hold lists, possibly empty.
        foreach (var item in OrderItems)
            if (item != null)
                visitor.Visit(item);
        foreach (var item in LeftExpressions)
            if (item != null)
                visitor.Visit(item);
        foreach (var item in RightExpressions)
            if (item != null)
                visitor.Visit(item);

        base.AcceptChildren(ref visitor);
    }
}
