/*
 * A joined table of the T-SQL tree: Left and Right are the two table sources, Modifier the join
 * clause that names the join kind and hint, and Target the ON condition (unset for CROSS JOIN,
 * CROSS APPLY and OUTER APPLY). A TableSourceNode of kind JoinedTable holds one; the binders read
 * the names both sides make visible through GetContextInfos, left side first.
 */
using Parser.Base;
using Parser.Base.Binding;

internal sealed class ContextMergeNode : AstNode
{
    private TableSourceNode _left;
    private TableSourceNode _right;
    private TableJoinNode2 _modifier;
    private SqlExpression _target;

    public ContextMergeNode(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal TableSourceNode Left
    {
        get => _left;
        set { _left = value; value?.SetParentNode(this); }
    }

    [Child]
    internal TableJoinNode2 Modifier
    {
        get => _modifier;
        set { _modifier = value; value?.SetParentNode(this); }
    }

    [Child]
    internal TableSourceNode Right
    {
        get => _right;
        set { _right = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SqlExpression Target
    {
        get => _target;
        set { _target = value; value?.SetParentNode(this); }
    }

    /// <summary>
    /// The left side's context infos followed by the right side's; both sides must be set.
    /// </summary>
    internal IEnumerable<ContextInfo> GetContextInfos()
    {
        List<ContextInfo> result = [];
        result.AddRange(Left.ContextInfos);
        result.AddRange(Right.ContextInfos);
        return result;
    }

    public override string NodeName => nameof(ContextMergeNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Left != null)
            visitor.Visit(Left);
        if (Modifier != null)
            visitor.Visit(Modifier);
        if (Right != null)
            visitor.Visit(Right);
        if (Target != null)
            visitor.Visit(Target);
        base.AcceptChildren(ref visitor);
    }
}
