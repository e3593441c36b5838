/*
 * Holds a start and an end name, both FullyQualifiedNameNode children, and an owned list of
 * DropClusteredIndexNode items. The walk visits start, end, then each non-null item in list order,
 * then the base class.
 */
using Parser.Base;

internal sealed class RangeNode : AstNode
{
    [Child]
    internal FullyQualifiedNameNode Start
    {
        get => start;
        set
        {
            start = value;
            value?.SetParentNode(this);
        }
    }
    
    private FullyQualifiedNameNode start;

    [Child]
    internal FullyQualifiedNameNode End
    {
        get => end;
        set
        {
            end = value;
            value?.SetParentNode(this);
        }
    }
    
    private FullyQualifiedNameNode end;

    [Child]
    internal OwnedList<DropClusteredIndexNode> Items => items ??= new OwnedList<DropClusteredIndexNode>(this);
    private OwnedList<DropClusteredIndexNode> items;

    public RangeNode(TextRange range)
        : base(range)
    {
    }

    public override string NodeName => StringResolver.GetString(-322556291);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Start != null)
            visitor.Visit(Start);
        if (End != null)
            visitor.Visit(End);
        if (Items != null)
        {
            foreach (var item in Items)
                if (item != null)
                    visitor.Visit(item);
        }

        base.AcceptChildren(ref visitor);
    }
}
