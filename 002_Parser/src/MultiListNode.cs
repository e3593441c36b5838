/*
 * Node combining a leading simple name, a trailing fully qualified name and two lists, one of
 * AssignmentNode2 entries and one of simple names. Both lists are created on first read and owned
 * by this node. The single-child setters make this node the parent of what they store.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class MultiListNode : AstNode
{
    private OwnedList<AssignmentNode2> _firstItems;
    private OwnedList<SimpleName> _secondItems;
    private SimpleName _lead;
    private FullyQualifiedNameNode _tail;

    public MultiListNode(TextRange textRange) : base(textRange) { }

    [Child]
    internal SimpleName Lead
    {
        get => _lead;
        set
        {
            _lead = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal FullyQualifiedNameNode Tail
    {
        get => _tail;
        set
        {
            _tail = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<AssignmentNode2> FirstItems
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _firstItems ??= new OwnedList<AssignmentNode2>(this);
    }

    [Child]
    internal OwnedList<SimpleName> SecondItems
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _secondItems ??= new OwnedList<SimpleName>(this);
    }

    public override string NodeName => StringResolver.GetString(-322543242);

    /// <summary>
    /// Lead and Tail are visited first, then every non-null assignment, then every non-null name,
    /// and finally the base traversal. A visitor that depends on order always sees the two single
    /// children before any list entry. Reading either list here creates it if it was never used, so
    /// both null checks always pass.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Lead != null)
        {
            visitor.Visit(Lead);
        }
        if (Tail != null)
        {
            visitor.Visit(Tail);
        }
        if (FirstItems != null)
        {
            foreach (AssignmentNode2 item in FirstItems)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        if (SecondItems != null)
        {
            foreach (SimpleName item in SecondItems)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
