/*
 * CREATE CONTRACT: the contract name (LeftOperand), the optional owner (RightOperand) and the
 * message entries (ListItems).
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

/// <summary>
/// Holds two name children and a list of message entries; each setter makes a non-null name a child
/// of this statement, and the list is created on the first read of ListItems with this statement as
/// owner. AcceptChildren visits LeftOperand, RightOperand, the entries in order, then the base
/// node.
/// </summary>
internal sealed class TwoChildStatement : Statement
{
    private SimpleName _leftOperand;
    private SimpleName _rightOperand;
    private OwnedList<UnaryNode> _listItems;

    public TwoChildStatement(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SimpleName LeftOperand
    {
        get => _leftOperand;
        set { _leftOperand = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SimpleName RightOperand
    {
        get => _rightOperand;
        set { _rightOperand = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<UnaryNode> ListItems => _listItems ??= new OwnedList<UnaryNode>(this);

    public override string NodeName => nameof(TwoChildStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (LeftOperand != null) visitor.Visit(LeftOperand);
        if (RightOperand != null) visitor.Visit(RightOperand);
        // Checks the field, not ListItems, so a contract without entries is walked without
        // creating an empty list.
        if (_listItems != null)
            foreach (var item in _listItems)
                if (item != null) visitor.Visit(item);
        base.AcceptChildren(ref visitor);
    }
}
