/*
 * Combines four optional children: a simple name, an expression list, a set clause and a row-range
 * clause. Each setter reparents its value to this node. Visiting passes each set child in that
 * order, followed by the base class's children.
 */
using Parser.Base;

internal sealed class FourPartNode : AstNode
{
    public FourPartNode(TextRange location) : base(location) {}

    [Child]
    internal SimpleName? Target { get; set { field = value; value?.SetParentNode(this); } }

    [Child]
    internal ExpressionList2? Source { get; set { field = value; value?.SetParentNode(this); } }

    [Child]
    internal SetClauseNode2? Condition { get; set { field = value; value?.SetParentNode(this); } }

    [Child]
    internal RowRangeClause? Alias { get; set { field = value; value?.SetParentNode(this); } }

    public override string NodeName => StringResolver.GetString(-322543259);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if(Target != null) visitor.Visit(Target);
        if(Source != null) visitor.Visit(Source);
        if(Condition != null) visitor.Visit(Condition);
        if(Alias != null) visitor.Visit(Alias);
        base.AcceptChildren(ref visitor);
    }
}
