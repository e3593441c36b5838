/*
 * One ADD or DROP clause of an ALTER EVENT SESSION (second form): the clause kind, the added event
 * (AddClause) or the dropped one (DropClause).
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class AlterEventAddDropV2Node : AstNode
{
    private AlterEventAddDropType _eventAddDropType;
    private EventAddClauseNode _addClause;
    private WrapperNode8 _dropClause;

    public AlterEventAddDropV2Node(TextRange textRange) : base(textRange)
    {
    }

    internal AlterEventAddDropType GetEventAddDropType() => _eventAddDropType;

    internal void SetEventAddDropType(AlterEventAddDropType value) => _eventAddDropType = value;

    [Child]
    internal EventAddClauseNode AddClause
    {
        get => _addClause;
        set { _addClause = value; value?.SetParentNode(this); }
    }

    [Child]
    internal WrapperNode8 DropClause
    {
        get => _dropClause;
        set { _dropClause = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(AlterEventAddDropV2Node);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (AddClause != null)
            visitor.Visit(AddClause);
        if (DropClause != null)
            visitor.Visit(DropClause);
        base.AcceptChildren(ref visitor);
    }
}
