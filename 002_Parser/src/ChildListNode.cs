/*
 * Parse tree node holding an optional nullable-option head followed by a list of identifier nodes.
 * It is visited head first, then each non-null list entry.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class ChildListNode : AstNode
{
    private OwnedList<IdentifierNode> _children;
    private NullableOptionNode _head;

    public ChildListNode(TextRange textRange) : base(textRange) { }

    [Child]
    internal NullableOptionNode Head
    {
        get => _head;
        set
        {
            _head = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The list is created on first read with this node as its owner, so the getter never returns
    /// null. Even the null check in AcceptChildren creates an empty list when none exists yet.
    /// </summary>
    [Child]
    internal OwnedList<IdentifierNode> Children
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _children ??= new OwnedList<IdentifierNode>(this);
    }

    public override string NodeName => StringResolver.GetString(-322513720);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Head != null)
        {
            visitor.Visit(Head);
        }
        if (Children != null)
        {
            // Null entries in the list are skipped rather than passed to the visitor.
            foreach (IdentifierNode child in Children)
            {
                if (child != null)
                {
                    visitor.Visit(child);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
