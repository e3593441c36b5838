/*
 * A statement with an optional target identifier and a list of identifier items, each owned by
 * this node. The walk visits the target, then each non-null item in order, then the base children.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Teradata.Ast;

internal sealed class AssignmentListStatement : Statement
{
    private OwnedList<IdentifierNode>? _items;
    private IdentifierNode? _target;

    public AssignmentListStatement(TextRange textRange) : base(textRange) { }

    [Child]
    internal IdentifierNode? Target
    {
        get => _target;
        set
        {
            _target = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The list is created lazily, so a statement without items carries no list until something
    /// reads this property.
    /// </summary>
    [Child]
    internal OwnedList<IdentifierNode> Items
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _items ??= new(this);
    }

    public override string NodeName => StringResolver.GetString(-322513744);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null)
            visitor.Visit(Target);

        foreach (IdentifierNode item in Items)
        {
            if (item != null)
                visitor.Visit(item);
        }

        base.AcceptChildren(ref visitor);
    }
}
