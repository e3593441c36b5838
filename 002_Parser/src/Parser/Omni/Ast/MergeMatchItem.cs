/*
 * One match branch of a merge. It holds a matched condition, a not-matched condition, a
 * MergeNotMatched action for the target, a MergeMatchType, and two lists of MergeMatched actions,
 * all linked to this item when assigned.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class MergeMatchItem(TextRange textRange) : AstNode(textRange)
{
    /// <summary>
    /// The required modifier makes every object initializer name this property, but null is still
    /// accepted and leaves the branch without that part. The same holds for the other required
    /// members.
    /// </summary>
    [Child] public required Expression MatchedCondition
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public required Expression NotMatchedCondition
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public required MergeNotMatched TargetNotMatched
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Type is not required, linked or visited, so it keeps its default value when omitted.
    /// </summary>
    public MergeMatchType Type { get; init; }

    [Child] public required MergeMatched[] MatchedList
    {
        get;
        init
        {
            field = value;
            if (value != null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    [Child] public required MergeMatched[] SourceNotMatchedList
    {
        get;
        init
        {
            field = value;
            if (value != null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    public override string NodeName => NodeNameProvider.GetString(-322540492);

    /// <summary>
    /// The visit order is MatchedCondition, NotMatchedCondition, TargetNotMatched, then the
    /// MatchedList entries, then the SourceNotMatchedList entries. Nulls are skipped at every
    /// level, so an item built with all nulls reaches only the base walk.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (MatchedCondition != null)
            visitor.Visit(MatchedCondition);
        if (NotMatchedCondition != null)
            visitor.Visit(NotMatchedCondition);
        if (TargetNotMatched != null)
            visitor.Visit(TargetNotMatched);

        if (MatchedList != null)
            foreach (var c in MatchedList)
                if (c != null) visitor.Visit(c);

        if (SourceNotMatchedList != null)
            foreach (var i in SourceNotMatchedList)
                if (i != null) visitor.Visit(i);
        base.AcceptChildren(ref visitor);
    }
}
