/*
 * One common table expression of a Db2 WITH: its definition (Left), its statements (Right), and whether it is private.
 */
using Parser.Base;
using Parser.Db2;

internal sealed class PairedOptionNode : AstNode
{
    /// <summary>
    /// A plain flag rather than a child node, read and written through GetIsPrivate and
    /// SetIsPrivate; it starts false and AcceptChildren never visits it.
    /// </summary>
    private bool _isPrivate;
    private WrapperNode _left;
    private StatementListNode _right;

    public PairedOptionNode(TextRange range) : base(range)
    {
    }

    internal bool GetIsPrivate() => _isPrivate;

    internal void SetIsPrivate(bool value) => _isPrivate = value;

    [Child]
    internal WrapperNode Left
    {
        get => _left;
        // Only the new node is linked to this parent; nothing here touches the node being
        // replaced, and a null clears the slot.
        set
        {
            _left = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal StatementListNode Right
    {
        get => _right;
        set
        {
            _right = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(PairedOptionNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Left is visited before Right, so the definition comes before its statements in any walk,
        // such as the depth list that WalkChildrenWithLevel builds.
        if (Left != null)
            visitor.Visit(Left);
        if (Right != null)
            visitor.Visit(Right);

        base.AcceptChildren(ref visitor);
    }
}
