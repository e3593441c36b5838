/*
 * One WHEN clause of a MERGE statement (MergeStatement8.Actions): the match kind; for WHEN
 * MATCHED the AND condition in ThenAction and the actions in MatchedActions; for NOT MATCHED [BY
 * TARGET] the AND condition in ElseAction and the INSERT action in Condition; for NOT MATCHED BY
 * SOURCE the actions in NotMatchedActions.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class MergeWhenClause : AstNode
{
    private MergeMatchType _matchType;
    private SqlExpression _thenAction;
    private SqlExpression _elseAction;
    private MergeNotMatchedClause _condition;
    private OwnedList<MergeAction> _matchedActions;
    private OwnedList<MergeAction> _notMatchedActions;

    public MergeWhenClause(TextRange textRange) : base(textRange)
    {
    }

    internal MergeMatchType GetMatchType() => _matchType;

    internal void SetMatchType(MergeMatchType value) => _matchType = value;

    [Child]
    internal SqlExpression ThenAction
    {
        get => _thenAction;
        set { _thenAction = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SqlExpression ElseAction
    {
        get => _elseAction;
        set { _elseAction = value; value?.SetParentNode(this); }
    }

    [Child]
    internal MergeNotMatchedClause Condition
    {
        get => _condition;
        set { _condition = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<MergeAction> MatchedActions => _matchedActions ??= new OwnedList<MergeAction>(this);

    [Child]
    internal OwnedList<MergeAction> NotMatchedActions => _notMatchedActions ??= new OwnedList<MergeAction>(this);

    public override string NodeName => nameof(MergeWhenClause);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ThenAction != null) visitor.Visit(ThenAction);
        if (ElseAction != null) visitor.Visit(ElseAction);
        if (Condition != null) visitor.Visit(Condition);
        if (_matchedActions != null)
            foreach (var item in _matchedActions)
                if (item != null) visitor.Visit(item);
        if (_notMatchedActions != null)
            foreach (var item in _notMatchedActions)
                if (item != null) visitor.Visit(item);
        base.AcceptChildren(ref visitor);
    }
}
