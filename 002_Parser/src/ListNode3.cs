/*
 * Syntax node pairing a source expression with a list of operand nodes, each attached to this node
 * as parent. AcceptChildren visits the source first, then each non-null item in list order, then
 * the base class's children.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

#pragma warning disable CS1591

internal sealed class ListNode3 : AstNode
{
    private OwnedList<OperandNode> _items;
    private SqlExpression _source;

    public ListNode3(TextRange range)
        : base(range)
    {
    }

    [Child]
    internal SqlExpression Source
    {
        get => _source;
        set
        {
            _source = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<OperandNode> Items
    {
        // The list is created on first access with this node as its owner, so Items is never null
        // and reading it from AcceptChildren allocates an empty list.
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _items ??= new OwnedList<OperandNode>(this);
    }

    public override string NodeName => StringResolver.GetString(-322558088);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Source != null)
        {
            visitor.Visit(Source);
        }
        if (Items != null)
        {
            foreach (var item0 in Items)
            {
                if (item0 != null)
                {
                    visitor.Visit(item0);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
#pragma warning restore CS1591
