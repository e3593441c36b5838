/*
 * Node pairing an IdentifierNode, First, with a DataTypeNode2, Second. Assigning either one sets
 * this node as its parent. AcceptChildren visits First then Second, skipping nulls, before the
 * base class's children.
 */
using Parser.Base;
internal sealed class PairChildNode : AstNode
{
    private IdentifierNode _first;
    private DataTypeNode2 _second;
    public PairChildNode(TextRange range) : base(range)
    {
    }
    [Child]
    internal IdentifierNode First
    {
        get => _first; 
        set
        {
            _first = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal DataTypeNode2 Second
    {
        get => _second; 
        set
        {
            _second = value;
            value?.SetParentNode(this);
        }
    }
    public override string NodeName => StringResolver.GetString(-322623428);
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (First != null)
            visitor.Visit(First);
        if (Second != null)
            visitor.Visit(Second);
        base.AcceptChildren(ref visitor);
    }
}
