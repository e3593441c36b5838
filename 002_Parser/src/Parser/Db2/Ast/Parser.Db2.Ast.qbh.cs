/*
 * Holds one WHEN branch of a MERGE: the match type as a plain value, an optional condition, THEN
 * and ELSE expressions, and two lists of actions for the matched and not-matched cases. Both lists
 * are created on first read with this node as owner, so reading either property never gives null.
 * AcceptChildren visits the condition, THEN and ELSE, then the matched and not-matched actions in
 * list order, skipping null entries, and ends with the base class's children.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

#nullable disable

namespace Parser.Db2.Ast;

internal sealed class MergeWhenClause : AstNode
{
    public MergeWhenClause(TextRange TextRange) : base(TextRange)
    {
    }

    /// <summary>
    /// Not a child node, so visitors never see it; it is read and written only through GetMatchType
    /// and SetMatchType.
    /// </summary>
    private Parser.TSQL.Base.MergeMatchType matchType;

    internal Parser.TSQL.Base.MergeMatchType GetMatchType()
    {
        return matchType;
    }

    internal void SetMatchType(Parser.TSQL.Base.MergeMatchType type)
    {
        matchType = type;
    }

    private MergeNotMatchedClause condition;

    /// <summary>
    /// Setting a node here makes this clause its parent.
    /// </summary>
    [Child]
    internal MergeNotMatchedClause Condition { get => condition; set { condition = value; value?.SetParentNode(this); } }

    private SqlExpression thenAction;

    [Child]
    internal SqlExpression ThenAction { get => thenAction; set { thenAction = value; value?.SetParentNode(this); } }

    private SqlExpression elseAction;

    [Child]
    internal SqlExpression ElseAction { get => elseAction; set { elseAction = value; value?.SetParentNode(this); } }

    private OwnedList<MergeAction> matchedActions;

    [Child]
    internal OwnedList<MergeAction> MatchedActions { [MethodImpl(MethodImplOptions.AggressiveInlining)] get => matchedActions ??= new OwnedList<MergeAction>(this); }

    private OwnedList<MergeAction> notMatchedActions;

    [Child]
    internal OwnedList<MergeAction> NotMatchedActions { [MethodImpl(MethodImplOptions.AggressiveInlining)] get => notMatchedActions ??= new OwnedList<MergeAction>(this); }

    public override string NodeName => StringResolver.GetString(-322540492);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Condition is not null) visitor.Visit(Condition);
        if (this.ThenAction is not null) visitor.Visit(ThenAction);
        if (this.ElseAction is not null) visitor.Visit(ElseAction);
        if (this.MatchedActions is not null)
        {
            foreach (var item in MatchedActions)
            {
                if (item is not null) visitor.Visit(item);
            }
        }

        if (this.NotMatchedActions is not null)
        {
            foreach (var item in NotMatchedActions)
            {
                if (item is not null) visitor.Visit(item);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
