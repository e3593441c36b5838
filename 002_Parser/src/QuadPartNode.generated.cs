/*
 * Holds four optional children of different kinds: an expression, a fully qualified name, a simple
 * name and a ColumnListNode2. Every setter makes this node the parent of the new value. Visitors
 * walk First, Second, Third and Fourth in that order, skipping unset slots, followed by the base
 * class's children.
 */
using Parser.Base;

internal sealed class QuadPartNode : AstNode
{
    private SqlExpression first;
    private FullyQualifiedNameNode second;
    private SimpleName third;
    private ColumnListNode2 fourth;

    public QuadPartNode(TextRange textRange) : base(textRange)
    {
    }

    [Child] internal SqlExpression First 
    {
        get => this.first;
        set
        {
            // The typed properties fix what each slot may hold, and assigning null clears the slot
            // without touching the node that was there.
            this.first = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal FullyQualifiedNameNode Second 
    {
        get => this.second;
        set
        {
            this.second = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal SimpleName Third 
    {
        get => this.third;
        set
        {
            this.third = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal ColumnListNode2 Fourth 
    {
        get => this.fourth;
        set
        {
            this.fourth = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322563246);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (First != null)
            visitor.Visit(First);
        if (Second != null)
            visitor.Visit(Second);
        if (Third != null)
            visitor.Visit(Third);
        if (Fourth != null)
            visitor.Visit(Fourth);

        base.AcceptChildren(ref visitor);
    }
}
