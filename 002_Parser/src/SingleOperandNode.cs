/*
 * Typed node wrapping one operand expression. Setting the operand makes this node its parent, and
 * traversal visits the operand, when present, before the base class's children.
 */
using Parser.Base;
using Parser.TSQL.SqlServer;

#nullable enable
internal sealed class SingleOperandNode : TypedNodeBase
{
    private SqlExpression operand;
    public SingleOperandNode(TextRange a) : base(a)
    {
    }
    [Child]
    internal SqlExpression Operand
    {
        set
        {
            this.operand = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.operand;
        }
    }
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322535729);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor a)
    {
        if (this.Operand != null)
        {
            a.Visit(this.Operand);
        }
        base.AcceptChildren<TVisitor>(ref a);
    }
}
