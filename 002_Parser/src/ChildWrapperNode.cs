/*
 * Expression node wrapping one FullSelectNode child, which is parented to this node when assigned
 * and, if present, visited before the base class's children.
 */
using Parser.Base;
internal sealed class ChildWrapperNode : ExpressionBase2
{
    private FullSelectNode _child;
    public ChildWrapperNode(TextRange range) : base(range)
    {
    }
    [Child]
    internal FullSelectNode Child
    {
        get => _child; 
        set
        {
            _child = value;
            value?.SetParentNode(this);
        }
    }
    public override string NodeName => StringResolver.GetString(-322514192);
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Child != null)
            visitor.Visit(Child);
        base.AcceptChildren(ref visitor);
    }
}
