/*
 * Groups a query-options node with two simple names as three optional children. Each setter
 * records this node as the parent, and visitors see Target, First and Second in that order,
 * skipping unset ones, and then the base class's children.
 */
using Parser.Base;

internal sealed class TripleOperandNode : AstNode
{
    private QueryOptionsNode target;
    private SimpleName first;
    private SimpleName second;

    public TripleOperandNode(TextRange textRange) : base(textRange)
    {
    }

    [Child] internal QueryOptionsNode Target 
    {
        get => this.target;
        set
        {
            this.target = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal SimpleName First 
    {
        get => this.first;
        set
        {
            this.first = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal SimpleName Second 
    {
        get => this.second;
        set
        {
            this.second = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322441429);

    /// <summary>
    /// If only Second is set, the visitor receives just that one node before the base children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null)
            visitor.Visit(Target);
        if (First != null)
            visitor.Visit(First);
        if (Second != null)
            visitor.Visit(Second);

        base.AcceptChildren(ref visitor);
    }
}
