/*
 * Recursive syntax node: a simple-name head, an expression tail and a list of further TreeNode
 * children, so nested entries form a tree of one type. Head and Tail are parented to this node
 * when set, and the list is created on first access with this node as its owner. AcceptChildren
 * visits head, tail, then each non-null child in list order, then the base node's children; deeper
 * levels are reached only if the visitor descends.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

#pragma warning disable CS1591

internal sealed class TreeNode : AstNode
{
    private OwnedList<TreeNode> names;
    private SimpleName _head;
    private SqlExpression _tail;

    public TreeNode(TextRange range)
        : base(range)
    {
    }

    [Child]
    internal SimpleName Head
    {
        get => this._head;
        set
        {
            this._head = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression Tail
    {
        get => this._tail;
        set
        {
            this._tail = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<TreeNode> Children
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => this.names ??= new OwnedList<TreeNode>(this);
    }

    public override string NodeName => StringResolver.GetString(-322572456);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Head != null)
        {
            visitor.Visit(this.Head);
        }
        if (this.Tail != null)
        {
            visitor.Visit(this.Tail);
        }
        if (this.Children != null)
        {
            foreach (var item0 in this.Children)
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
