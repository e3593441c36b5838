/*
 * Groups an optional target name, data-type source and quoted-string filter under one node, and
 * visits them in that order before the base class's children.
 */
using Parser.Base;

internal sealed class SelectClauseNode : AstNode
{
    public SelectClauseNode(TextRange location) : base(location) {}

    /// <summary>
    /// Assigning a child makes this node its parent. Assigning null only clears the slot and does
    /// nothing to the node it replaced.
    /// </summary>
    [Child]
    internal SimpleName? Target { get; set { field = value; value?.SetParentNode(this); } }

    [Child]
    internal DataTypeReference? Source { get; set { field = value; value?.SetParentNode(this); } }

    [Child]
    internal QuotedStringLiteral? Filter { get; set { field = value; value?.SetParentNode(this); } }

    public override string NodeName => StringResolver.GetString(-322564067);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if(Target != null) visitor.Visit(Target);
        if(Source != null) visitor.Visit(Source);
        if(Filter != null) visitor.Visit(Filter);
        base.AcceptChildren(ref visitor);
    }
}
