/*
 * Wraps a single optional string-literal node, which is passed to the visitor before the base
 * class's children.
 */
using Parser.Base;

internal sealed class WrappedNode : AstNode
{
    public WrappedNode(TextRange location) : base(location) {}

    [Child]
    internal StringLiteralNode? Inner { get; set { field = value; value?.SetParentNode(this); } }

    public override string NodeName => StringResolver.GetString(-322513357);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if(Inner != null) visitor.Visit(Inner);
        base.AcceptChildren(ref visitor);
    }
}
