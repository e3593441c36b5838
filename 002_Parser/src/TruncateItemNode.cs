/*
 * One item of a truncate statement. It stores an item kind as plain state, plus a target child and
 * an operand expression that are reparented here on assignment. Visitors see the target first,
 * then the operand, then the base node's children, and either child may be missing.
 */
using Parser.Base;
using Parser.TSQL.Base;

#nullable enable
internal sealed class TruncateItemNode : AstNode
{
    /// <summary>
    /// Not visited during traversal. Read it through GetItemType; it holds the enum default until
    /// SetItemType is called.
    /// </summary>
    private TruncateItemType itemType;
    private TwoOperandNode2 target;
    private SqlExpression operand;
    public TruncateItemNode(TextRange a) : base(a)
    {
    }
    internal TruncateItemType GetItemType()
    {
        return this.itemType;
    }
    internal void SetItemType(TruncateItemType a)
    {
        this.itemType = a;
    }
    [Child]
    internal TwoOperandNode2 Target
    {
        set
        {
            this.target = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.target;
        }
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
            return StringResolver.GetString(-322543890);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor a)
    {
        if (this.Target != null)
        {
            a.Visit(this.Target);
        }
        if (this.Operand != null)
        {
            a.Visit(this.Operand);
        }
        base.AcceptChildren<TVisitor>(ref a);
    }
}
