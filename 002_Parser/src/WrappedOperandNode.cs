/*
 * Adds one optional operand expression to a single-body statement. The operand is reparented on
 * assignment and visited before the base class's children.
 */
using Parser.Base;

internal sealed class WrappedOperandNode : SingleBodyStatement
{
    public WrappedOperandNode(TextRange location) : base(location) {}

    [Child]
    internal SqlExpression? Operand { get; set { field = value; value?.SetParentNode(this); } }

    public override string NodeName => StringResolver.GetString(-322539870);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if(Operand != null) visitor.Visit(Operand);
        base.AcceptChildren(ref visitor);
    }
}
